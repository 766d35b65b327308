Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Globalization
Partial Public Class CreditMemos
#Region "Populate Database"


    ''' <summary>
    ''' Writes each credit memo in the list to the creditmemo table. A memo whose TxnID is already
    ''' stored is updated; otherwise it is inserted. When sub-tables are enabled, the method then
    ''' replaces each memo's linked transactions, lines and line groups. The work runs as four
    ''' passes over the same list: headers, linked transactions, lines, and groups with their nested
    ''' lines. A failure inside one memo's step is written to the log and reported through NewError,
    ''' and the loop moves on to the next memo, so one bad record does not stop the batch.
    ''' Cancellation is checked only at the start of a memo, and it ends the whole method, later
    ''' passes included.
    ''' </summary>
    Private Sub OraclePopulate(_creditMemoList As List(Of CreditMemo))

        ' These four strings are shared by the header pass and by all three child passes.
        ' strSQLCriteria carries only the COUNT query. strSQLColumn and strSQLValues collect the
        ' two halves of each INSERT. strSQL holds the complete statement that is run and, on
        ' failure, written to the log. Because they live at method scope and not inside a loop,
        ' each builder must reset them before use, as the loops below do. Otherwise text from one
        ' row or memo would run into the next.
        Dim strSQLCriteria As String = ""
        ' Holds the comma-separated column names of the INSERT being built. It is emptied before
        ' each header insert and before each child row. Appending a second row's names to the
        ' first would repeat columns, and the database rejects a column named twice in one INSERT.
        ' The update branch never uses it, so after an update it still holds whatever the last
        ' insert left.
        Dim strSQLColumn As String = ""
        ' The twin of strSQLColumn. It receives one ':Name' placeholder for every column name
        ' added there, in the same order. The nth column therefore lines up with the nth
        ' placeholder and, under positional binding, with the nth parameter. A field that adds to
        ' one list but not the other would shift every later value by one position.
        Dim strSQLValues As String = ""
        ' Reassigned before each statement is built, and read by every Catch in the method. Its
        ' value when a failure happens is what the log shows, so it reflects how far the current
        ' statement had got. If a date or decimal parse throws part way through an update, the log
        ' shows the SET list up to the field before it. An insert that fails the same way shows
        ' only the opening 'INSERT INTO ... ( ', because the column and value lists are joined
        ' into strSQL only at the end.
        Dim strSQL As String = ""
        ' Declared Object because ExecuteScalar returns Object. The comparison with zero below is
        ' therefore resolved at run time against whatever numeric type the provider returns for
        ' COUNT(*).
        Dim lngResult As Object = 0
            ' The list is walked in its stored order and is not changed here. An empty list makes
            ' this loop do nothing. The three child passes below then also do nothing, so no child
            ' rows are deleted either. Each memo's outcome is independent of its neighbours: the
            ' counters and the log record each one separately.
            For Each oCreditMemo In _creditMemoList
                ' The Try is inside the loop so that an exception affects only the current memo.
                Try
                    ' Checked once per memo, before any database work for it. Returning here
                    ' leaves every memo not yet reached unwritten. It also skips all the sub-table
                    ' passes, because those loops come after this one in the same method.
                    If gCancel Then
                        ' Handlers run synchronously before the Return. This check comes before
                        ' the gRecordSent increment, so the memo at which cancellation is seen is
                        ' not counted. No StatusEvent or RecordEvent is raised for it. Memos
                        ' written before it keep their header rows, because nothing in this method
                        ' undoes them.
                        RaiseEvent CancelEvent()
                        ' Return leaves the Sub straight from inside the Try. There is no Finally
                        ' block, so nothing else runs. The gSupportSubTablesPopulate test is never
                        ' reached, and no child table is touched for any memo, including those
                        ' whose headers were already written in this pass.
                        Return
                    End If
                    ' Counted before the write, so gRecordSent includes memos that later fail. It
                    ' drives the progress reported just below against gtotalRecord.
                    gRecordSent += 1
                    ' Cleared for each memo so that the Catch logs this memo's statement, not the
                    ' one left over from the previous memo.
                    strSQL = ""
                    ' The same status text is raised for every memo, so handlers see movement only
                    ' through the RecordEvent that follows. Both events fire before the database
                    ' is contacted for this memo. A handler therefore reports a memo as being sent
                    ' even when its write then fails.
                    RaiseEvent StatusEvent("Sending to database: CreditMemo")
                    ' Reports the running count against the expected total. With gtotalRecord at
                    ' 200, the third memo reports (3, 200). Both values are shared globals rather
                    ' than locals. Nothing here stops gRecordSent from exceeding gtotalRecord if
                    ' the list holds more memos than that total, or if gRecordSent was not reset
                    ' before the call.
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' The existence check runs only when user-data fields are supported, gAppendData
                    ' is empty or RefreshFromQB is writing. Unlike OrElse, Or evaluates both
                    ' operands.
                    If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                        ' The query has one placeholder only, so the single parameter added next
                        ' binds to it whatever binding mode is in force. COUNT(*) returns one row
                        ' even when no row matches. The scalar result is therefore zero, not
                        ' Nothing, for a TxnID that is not yet stored, and the zero sends the memo
                        ' to the insert branch.
                        strSQLCriteria = "SELECT COUNT(*) FROM creditmemo WHERE TxnID = :TxnID"
                        ' ODP.NET commands bind parameters by position unless BindByName is set to
                        ' True, and no command in this method sets it. Every statement here
                        ' therefore depends on the parameters being added in the same order as
                        ' their placeholders appear in the SQL text. The names passed to
                        ' OracleParameter do not decide the match. When moving or adding a field,
                        ' keep its Parameters.Add next to the text it feeds, and in the same
                        ' relative place.
                        commandOracle = New OracleCommand(strSQLCriteria, oConnOracle)
                        ' The value is the memo's TxnID as it stands, with no emptiness test,
                        ' unlike the fields of the write statements. The command is new for each
                        ' memo and is disposed right after the count. None of its parameters can
                        ' leak into the UPDATE or INSERT command built next, which starts with an
                        ' empty collection of its own.
                        commandOracle.Parameters.Add(New OracleParameter("TxnID", oCreditMemo.TxnID))
                        ' Returns the single COUNT(*) value. If this call throws, strSQL is still
                        ' empty, so the log entry for this memo carries no statement text.
                        lngResult = commandOracle.ExecuteScalar()
                        ' Disposing the command does not close oConnOracle. The same open
                        ' connection is handed to the write command below and to every later
                        ' command in the method, including those of the three child passes.
                        commandOracle.Dispose()
                    End If
                    ' A count above zero takes the update path and zero takes the insert path. The
                    ' match is on TxnID alone, so when more than one row carries that TxnID, the
                    ' single UPDATE below changes all of them.
                    If lngResult > 0 Then
                        'Update record
                        strSQL = "UPDATE creditmemo Set "

                        ' A fresh command with no connection. The connection and text are attached
                        ' only after the SET list is complete, at the end of the With block.
                        commandOracle = New OracleCommand

                        ' commandOracle is a shared variable, not a local. At this point it refers
                        ' to the new update command. If anything inside the block throws, such as
                        ' a date parse, the Catch disposes this command through that variable
                        ' before moving on to the next memo.
                        With commandOracle
                            ' The command was just created, so the collection already holds no
                            ' parameters and the count starts at zero. Each If below adds at most
                            ' one parameter. This keeps the parameter list and the placeholder
                            ' text growing in lockstep, one field at a time.
                            .Parameters.Clear()
                            ' Each field is written only when its string is non-empty. On update,
                            ' an empty source field leaves the stored column as it was instead of
                            ' clearing it. On insert, the column is left out of the statement, so
                            ' it takes whatever the table gives a missing column. The same rule
                            ' applies to every field in every statement below.
                            If oCreditMemo.TimeCreated <> "" Then
                                ' Convert.ToDateTime parses with the invariant culture. A
                                ' string it cannot parse throws FormatException, which abandons
                                ' this memo's header write and goes to the Catch, so no header
                                ' data for this memo is written. This applies to every
                                ' Convert.ToDateTime in this method; in the child passes, the
                                ' failure also ends the rest of that memo's list.
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oCreditMemo.TimeCreated, CultureInfo.InvariantCulture)))
                                ' TimeCreated is the only SET item without a leading comma. Every
                                ' later item starts with one; without TimeCreated, the comma left
                                ' after "Set " is removed once the list is complete. Example with
                                ' TimeCreated and EditSequence set: "UPDATE creditmemo Set
                                ' TimeCreated=:TimeCreated,EditSequence=:EditSequence WHERE
                                ' TxnID=:TxnID".
                                strSQL &= "TimeCreated=:TimeCreated"
                            End If
                            ' Each later field is independent of TimeCreated. A memo with
                            ' TimeModified but no TimeCreated first yields 'UPDATE creditmemo Set
                            ' ,TimeModified=:TimeModified'. The comma after 'Set ' stays in the
                            ' text until the Replace after LSData removes it. A time string that
                            ' carries a UTC offset is shifted by the parse to the local time of
                            ' the machine running this code. The value stored can therefore depend
                            ' on that machine's time zone.
                            If oCreditMemo.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oCreditMemo.TimeModified, CultureInfo.InvariantCulture)))
                                strSQL &= ",TimeModified=:TimeModified"
                            End If
                            ' EditSequence is bound as the text received, with no conversion. Any
                            ' value, numeric or not, reaches the column without a parse that could
                            ' throw in this method. If the column cannot hold the text, the error
                            ' comes from ExecuteNonQuery instead.
                            If oCreditMemo.EditSequence <> "" Then
                                .Parameters.Add(New OracleParameter("EditSequence", oCreditMemo.EditSequence))
                                strSQL &= ",EditSequence=:EditSequence"
                            End If
                            ' TxnNumber is also bound as text. No numeric parse is done here, so a
                            ' non-numeric TxnNumber cannot raise a FormatException in this method.
                            ' Any conversion to the column's type is left to the database when the
                            ' statement runs.
                            If oCreditMemo.TxnNumber <> "" Then
                                .Parameters.Add(New OracleParameter("TxnNumber", oCreditMemo.TxnNumber))
                                strSQL &= ",TxnNumber=:TxnNumber"
                            End If
                            ' Each reference is stored as a ListID and a FullName, tested
                            ' separately. On update, a source that supplies only the ListID
                            ' changes that column and leaves the stored FullName as it was. The
                            ' pair in the row can then come from two different writes until a
                            ' later update sends both values together.
                            If oCreditMemo.CustomerRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_ListID", oCreditMemo.CustomerRef_ListID))
                                strSQL &= ",CustomerRef_ListID=:CustomerRef_ListID"
                            End If
                            If oCreditMemo.CustomerRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_FullName", oCreditMemo.CustomerRef_FullName))
                                strSQL &= ",CustomerRef_FullName=:CustomerRef_FullName"
                            End If
                            ' The class reference follows the same pair rule as the customer
                            ' reference. There are two independent tests and at most two
                            ' parameters, and the names appear in the text in the same order as
                            ' their parameters are added.
                            If oCreditMemo.ClassRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_ListID", oCreditMemo.ClassRef_ListID))
                                strSQL &= ",ClassRef_ListID=:ClassRef_ListID"
                            End If
                            If oCreditMemo.ClassRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_FullName", oCreditMemo.ClassRef_FullName))
                                strSQL &= ",ClassRef_FullName=:ClassRef_FullName"
                            End If
                            ' When neither AR account field has text, both are skipped and the
                            ' parameter count does not move. The next field added then takes the
                            ' next position, so skipped fields leave no gap between parameters and
                            ' placeholders.
                            If oCreditMemo.ARAccountRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_ListID", oCreditMemo.ARAccountRef_ListID))
                                strSQL &= ",ARAccountRef_ListID=:ARAccountRef_ListID"
                            End If
                            If oCreditMemo.ARAccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_FullName", oCreditMemo.ARAccountRef_FullName))
                                strSQL &= ",ARAccountRef_FullName=:ARAccountRef_FullName"
                            End If
                            ' The template reference fields are plain strings. An empty ListID
                            ' with a non-empty FullName adds only the FullName pair. That gives
                            ' ',TemplateRef_FullName=:TemplateRef_FullName' in the text and
                            ' exactly one parameter.
                            If oCreditMemo.TemplateRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("TemplateRef_ListID", oCreditMemo.TemplateRef_ListID))
                                strSQL &= ",TemplateRef_ListID=:TemplateRef_ListID"
                            End If
                            If oCreditMemo.TemplateRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("TemplateRef_FullName", oCreditMemo.TemplateRef_FullName))
                                strSQL &= ",TemplateRef_FullName=:TemplateRef_FullName"
                            End If
                            ' TxnDate is sent as a DateTime, not as text. A date with no time part
                            ' parses to midnight of that day. Under the invariant culture, a
                            ' slashed date is read month first, then day. A source that writes day
                            ' first would be stored with the two swapped, or would fail the parse
                            ' when the day is above twelve.
                            If oCreditMemo.TxnDate <> "" Then
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(oCreditMemo.TxnDate, CultureInfo.InvariantCulture)))
                                strSQL &= ",TxnDate=:TxnDate"
                            End If
                            ' RefNumber is text and is sent unchanged, including leading zeros and
                            ' letters, since no numeric parse is applied to it.
                            If oCreditMemo.RefNumber <> "" Then
                                .Parameters.Add(New OracleParameter("RefNumber", oCreditMemo.RefNumber))
                                strSQL &= ",RefNumber=:RefNumber"
                            End If
                            If oCreditMemo.BillAddress_Addr1 <> "" Then
                                .Parameters.Add(New OracleParameter(",BillAddress_Addr1", oCreditMemo.BillAddress_Addr1))
                                strSQL &= ",BillAddress_Addr1=:BillAddress_Addr1"
                            End If
                            ' The address parts are independent. With only Addr2 and City
                            ' supplied, the SET list gains
                            ' ',BillAddress_Addr2=:BillAddress_Addr2,BillAddress_City=:BillAddress_City'
                            ' and two parameters in that order. Addr1, Addr3 to Addr5 and the
                            ' other stored parts keep their old values, because an update never
                            ' names them.
                            If oCreditMemo.BillAddress_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr2", oCreditMemo.BillAddress_Addr2))
                                strSQL &= ",BillAddress_Addr2=:BillAddress_Addr2"
                            End If
                            If oCreditMemo.BillAddress_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr3", oCreditMemo.BillAddress_Addr3))
                                strSQL &= ",BillAddress_Addr3=:BillAddress_Addr3"
                            End If
                            If oCreditMemo.BillAddress_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr4", oCreditMemo.BillAddress_Addr4))
                                strSQL &= ",BillAddress_Addr4=:BillAddress_Addr4"
                            End If
                            If oCreditMemo.BillAddress_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr5", oCreditMemo.BillAddress_Addr5))
                                strSQL &= ",BillAddress_Addr5=:BillAddress_Addr5"
                            End If
                            ' City, State, PostalCode and Country are bound as text. PostalCode in
                            ' particular is not parsed, so codes with letters, spaces or a leading
                            ' zero are stored exactly as given.
                            If oCreditMemo.BillAddress_City <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_City", oCreditMemo.BillAddress_City))
                                strSQL &= ",BillAddress_City=:BillAddress_City"
                            End If
                            If oCreditMemo.BillAddress_State <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_State", oCreditMemo.BillAddress_State))
                                strSQL &= ",BillAddress_State=:BillAddress_State"
                            End If
                            If oCreditMemo.BillAddress_PostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_PostalCode", oCreditMemo.BillAddress_PostalCode))
                                strSQL &= ",BillAddress_PostalCode=:BillAddress_PostalCode"
                            End If
                            If oCreditMemo.BillAddress_Country <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Country", oCreditMemo.BillAddress_Country))
                                strSQL &= ",BillAddress_Country=:BillAddress_Country"
                            End If
                            ' The note is the last bill-address field. To add an address field,
                            ' add its parameter and its SET text inside the same If, in the same
                            ' relative place. The positions of all later fields then shift
                            ' together and stay matched.
                            If oCreditMemo.BillAddress_Note <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Note", oCreditMemo.BillAddress_Note))
                                strSQL &= ",BillAddress_Note=:BillAddress_Note"
                            End If
                            ' The ship address block has the same shape as the bill address block.
                            ' Its order need not match the insert branch, because each statement
                            ' is built and bound by itself. What must match is the order of
                            ' parameters and placeholders within this one statement.
                            If oCreditMemo.ShipAddress_Addr1 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr1", oCreditMemo.ShipAddress_Addr1))
                                strSQL &= ",ShipAddress_Addr1=:ShipAddress_Addr1"
                            End If
                            If oCreditMemo.ShipAddress_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr2", oCreditMemo.ShipAddress_Addr2))
                                strSQL &= ",ShipAddress_Addr2=:ShipAddress_Addr2"
                            End If
                            If oCreditMemo.ShipAddress_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr3", oCreditMemo.ShipAddress_Addr3))
                                strSQL &= ",ShipAddress_Addr3=:ShipAddress_Addr3"
                            End If
                            If oCreditMemo.ShipAddress_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr4", oCreditMemo.ShipAddress_Addr4))
                                strSQL &= ",ShipAddress_Addr4=:ShipAddress_Addr4"
                            End If
                            If oCreditMemo.ShipAddress_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr5", oCreditMemo.ShipAddress_Addr5))
                                strSQL &= ",ShipAddress_Addr5=:ShipAddress_Addr5"
                            End If
                            If oCreditMemo.ShipAddress_City <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_City", oCreditMemo.ShipAddress_City))
                                strSQL &= ",ShipAddress_City=:ShipAddress_City"
                            End If
                            If oCreditMemo.ShipAddress_State <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_State", oCreditMemo.ShipAddress_State))
                                strSQL &= ",ShipAddress_State=:ShipAddress_State"
                            End If
                            If oCreditMemo.ShipAddress_PostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", oCreditMemo.ShipAddress_PostalCode))
                                strSQL &= ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                            End If
                            ' Country and Note close the ship address fields. Like every text
                            ' field here, they are skipped when empty. Sending blanks therefore
                            ' cannot clear a stored ship address through this update; the old
                            ' values stay.
                            If oCreditMemo.ShipAddress_Country <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Country", oCreditMemo.ShipAddress_Country))
                                strSQL &= ",ShipAddress_Country=:ShipAddress_Country"
                            End If
                            If oCreditMemo.ShipAddress_Note <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Note", oCreditMemo.ShipAddress_Note))
                                strSQL &= ",ShipAddress_Note=:ShipAddress_Note"
                            End If
                            If oCreditMemo.IsPending <> "" Then
                                ' IsPending and the other Is flags are bound as their source
                                ' strings, not converted to a boolean or number, so the column
                                ' receives the text exactly as supplied.
                                .Parameters.Add(New OracleParameter("IsPending", oCreditMemo.IsPending))
                                strSQL &= ",IsPending=:IsPending"
                            End If
                            If oCreditMemo.PONumber <> "" Then
                                .Parameters.Add(New OracleParameter("PONumber", oCreditMemo.PONumber))
                                strSQL &= ",PONumber=:PONumber"
                            End If
                            ' The terms reference pair is handled like the other references.
                            ' Neither value is checked against any list here; whatever text
                            ' arrives is written.
                            If oCreditMemo.TermsRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("TermsRef_ListID", oCreditMemo.TermsRef_ListID))
                                strSQL &= ",TermsRef_ListID=:TermsRef_ListID"
                            End If
                            If oCreditMemo.TermsRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("TermsRef_FullName", oCreditMemo.TermsRef_FullName))
                                strSQL &= ",TermsRef_FullName=:TermsRef_FullName"
                            End If
                            ' DueDate is parsed like TxnDate. If TxnDate parsed but DueDate does
                            ' not, the FormatException stops the build before ExecuteNonQuery, so
                            ' TxnDate is not written either. Every parse finishes before the
                            ' statement runs, so a header update is all or nothing at the parse
                            ' stage.
                            If oCreditMemo.DueDate <> "" Then
                                .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(oCreditMemo.DueDate, CultureInfo.InvariantCulture)))
                                strSQL &= ",DueDate=:DueDate"
                            End If
                            ' The sales rep pair is bound as text. This pair and the remaining
                            ' reference pairs carry no conversion, so they cannot fail at the
                            ' parse stage; any error from them comes from the database.
                            If oCreditMemo.SalesRepRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_ListID", oCreditMemo.SalesRepRef_ListID))
                                strSQL &= ",SalesRepRef_ListID=:SalesRepRef_ListID"
                            End If
                            If oCreditMemo.SalesRepRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_FullName", oCreditMemo.SalesRepRef_FullName))
                                strSQL &= ",SalesRepRef_FullName=:SalesRepRef_FullName"
                            End If
                            ' FOB is free text, bound as given. Like the other string fields, it
                            ' can fail only when the statement runs, for example if the text is
                            ' longer than the column allows.
                            If oCreditMemo.FOB <> "" Then
                                .Parameters.Add(New OracleParameter("FOB", oCreditMemo.FOB))
                                strSQL &= ",FOB=:FOB"
                            End If
                            ' ShipDate is the fifth date in the header, after TimeCreated,
                            ' TimeModified, TxnDate and DueDate, and is parsed the same way. A
                            ' value made only of spaces passes the emptiness test and then fails
                            ' the parse, which sends the memo to the Catch.
                            If oCreditMemo.ShipDate <> "" Then
                                .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(oCreditMemo.ShipDate, CultureInfo.InvariantCulture)))
                                strSQL &= ",ShipDate=:ShipDate"
                            End If
                            If oCreditMemo.ShipMethodRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", oCreditMemo.ShipMethodRef_ListID))
                                strSQL &= ",ShipMethodRef_ListID=:ShipMethodRef_ListID"
                            End If
                            If oCreditMemo.ShipMethodRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", oCreditMemo.ShipMethodRef_FullName))
                                strSQL &= ",ShipMethodRef_FullName=:ShipMethodRef_FullName"
                            End If
                            If oCreditMemo.Subtotal <> "" Then
                                ' Convert.ToDecimal also parses with the invariant culture, so
                                ' "12.50" parses as 12.50 whatever the regional settings. This
                                ' applies to every Convert.ToDecimal in this method.
                                .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(oCreditMemo.Subtotal, CultureInfo.InvariantCulture)))
                                strSQL &= ",Subtotal=:Subtotal"
                            End If
                            If oCreditMemo.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", oCreditMemo.ItemSalesTaxRef_ListID))
                                strSQL &= ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                            End If
                            If oCreditMemo.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", oCreditMemo.ItemSalesTaxRef_FullName))
                                strSQL &= ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                            End If
                            ' Parsed under NumberStyles.Number rules. '7.25' binds 7.25, and
                            ' '1,000.5' binds 1000.5, because the invariant culture reads ',' as a
                            ' thousands separator. A percent sign in the text makes the parse
                            ' throw. No division by 100 is applied, so 7.25 stays 7.25 in the
                            ' column.
                            If oCreditMemo.SalesTaxPercentage <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(oCreditMemo.SalesTaxPercentage, CultureInfo.InvariantCulture)))
                                strSQL &= ",SalesTaxPercentage=:SalesTaxPercentage"
                            End If
                            ' A leading or trailing sign is accepted, so '-15.00' and '15.00-'
                            ' both bind -15.00. An exponent form such as '1E3' throws, because
                            ' NumberStyles.Number does not allow an exponent.
                            If oCreditMemo.SalesTaxTotal <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(oCreditMemo.SalesTaxTotal, CultureInfo.InvariantCulture)))
                                strSQL &= ",SalesTaxTotal=:SalesTaxTotal"
                            End If
                            ' White space around the number is allowed, so ' 99.90 ' binds 99.90.
                            ' The emptiness test, however, looks at the raw string. Text made only
                            ' of spaces passes the test and then fails the parse, which sends this
                            ' memo to the Catch with no header written.
                            If oCreditMemo.TotalAmount <> "" Then
                                .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(oCreditMemo.TotalAmount, CultureInfo.InvariantCulture)))
                                strSQL &= ",TotalAmount=:TotalAmount"
                            End If
                            ' CreditRemaining is parsed with the same rules. A value carrying a
                            ' currency symbol throws, because currency symbols are not part of
                            ' NumberStyles.Number.
                            If oCreditMemo.CreditRemaining <> "" Then
                                .Parameters.Add(New OracleParameter("CreditRemaining", Convert.ToDecimal(oCreditMemo.CreditRemaining, CultureInfo.InvariantCulture)))
                                strSQL &= ",CreditRemaining=:CreditRemaining"
                            End If
                            If oCreditMemo.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID", oCreditMemo.CurrencyRef_ListID))
                                strSQL &= ",CurrencyRef_ListID=:CurrencyRef_ListID"
                            End If
                            If oCreditMemo.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName", oCreditMemo.CurrencyRef_FullName))
                                strSQL &= ",CurrencyRef_FullName=:CurrencyRef_FullName"
                            End If
                            ' ExchangeRate is held as Decimal, which keeps 28 to 29 significant
                            ' digits. A rate such as '1.23456789' is therefore bound without the
                            ' binary rounding a Double could introduce.
                            If oCreditMemo.ExchangeRate <> "" Then
                                .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(oCreditMemo.ExchangeRate, CultureInfo.InvariantCulture)))
                                strSQL &= ",ExchangeRate=:ExchangeRate"
                            End If
                            ' The home-currency amount is parsed separately from CreditRemaining.
                            ' Nothing here checks that the two agree with ExchangeRate; each
                            ' column gets the value sent for it.
                            If oCreditMemo.CreditRemainingInHomeCurrency <> "" Then
                                .Parameters.Add(New OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(oCreditMemo.CreditRemainingInHomeCurrency, CultureInfo.InvariantCulture)))
                                strSQL &= ",CreditRemainingInHomeCurrency=:CreditRemainingInHomeCurrency"
                            End If
                            ' Memo is free text and may be long. It is bound as a parameter, so
                            ' quotes, colons or semicolons inside it do not change the SQL text.
                            If oCreditMemo.Memo <> "" Then
                                .Parameters.Add(New OracleParameter("Memo", oCreditMemo.Memo))
                                strSQL &= ",Memo=:Memo"
                            End If
                            ' The customer message pair is another independent ListID and FullName
                            ' pair. If only one of them is non-empty, exactly one parameter is
                            ' added for it.
                            If oCreditMemo.CustomerMsgRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", oCreditMemo.CustomerMsgRef_ListID))
                                strSQL &= ",CustomerMsgRef_ListID=:CustomerMsgRef_ListID"
                            End If
                            If oCreditMemo.CustomerMsgRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", oCreditMemo.CustomerMsgRef_FullName))
                                strSQL &= ",CustomerMsgRef_FullName=:CustomerMsgRef_FullName"
                            End If
                            If oCreditMemo.IsToBePrinted <> "" Then
                                .Parameters.Add(New OracleParameter("IsToBePrinted", oCreditMemo.IsToBePrinted))
                                strSQL &= ",IsToBePrinted=:IsToBePrinted"
                            End If
                            If oCreditMemo.IsToBeEmailed <> "" Then
                                .Parameters.Add(New OracleParameter("IsToBeEmailed", oCreditMemo.IsToBeEmailed))
                                strSQL &= ",IsToBeEmailed=:IsToBeEmailed"
                            End If
                            If oCreditMemo.IsTaxIncluded <> "" Then
                                .Parameters.Add(New OracleParameter("IsTaxIncluded", oCreditMemo.IsTaxIncluded))
                                strSQL &= ",IsTaxIncluded=:IsTaxIncluded"
                            End If
                            ' The customer sales tax code pair is the last reference pair of the
                            ' header. The fields after it are free text, custom values and the two
                            ' bookkeeping columns.
                            If oCreditMemo.CustSalesTaxCodeRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", oCreditMemo.CustSalesTaxCodeRef_ListID))
                                strSQL &= ",CustSalesTaxCodeRef_ListID=:CustSalesTaxCodeRef_ListID"
                            End If
                            If oCreditMemo.CustSalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", oCreditMemo.CustSalesTaxCodeRef_FullName))
                                strSQL &= ",CustSalesTaxCodeRef_FullName=:CustSalesTaxCodeRef_FullName"
                            End If
                            ' Other and ExternalGUID are plain text. ExternalGUID is not checked
                            ' for GUID format here, so any non-empty text is accepted and written.
                            If oCreditMemo.Other <> "" Then
                                .Parameters.Add(New OracleParameter("Other", oCreditMemo.Other))
                                strSQL &= ",Other=:Other"
                            End If
                            If oCreditMemo.ExternalGUID <> "" Then
                                .Parameters.Add(New OracleParameter("ExternalGUID", oCreditMemo.ExternalGUID))
                                strSQL &= ",ExternalGUID=:ExternalGUID"
                            End If
                            ' The fifteen custom fields are independent and optional. With
                            ' CustomField1 and CustomField15 set and the rest empty, the text
                            ' gains ',CustomField1=:CustomField1,CustomField15=:CustomField15' and
                            ' two parameters in that order. The thirteen other stored custom
                            ' values stay unchanged.
                            If oCreditMemo.CustomField1 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField1", oCreditMemo.CustomField1))
                                strSQL &= ",CustomField1=:CustomField1"
                            End If
                            If oCreditMemo.CustomField2 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", oCreditMemo.CustomField2))
                                strSQL &= ",CustomField2=:CustomField2"
                            End If
                            If oCreditMemo.CustomField3 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", oCreditMemo.CustomField3))
                                strSQL &= ",CustomField3=:CustomField3"
                            End If
                            If oCreditMemo.CustomField4 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", oCreditMemo.CustomField4))
                                strSQL &= ",CustomField4=:CustomField4"
                            End If
                            If oCreditMemo.CustomField5 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", oCreditMemo.CustomField5))
                                strSQL &= ",CustomField5=:CustomField5"
                            End If
                            If oCreditMemo.CustomField6 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", oCreditMemo.CustomField6))
                                strSQL &= ",CustomField6=:CustomField6"
                            End If
                            If oCreditMemo.CustomField7 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", oCreditMemo.CustomField7))
                                strSQL &= ",CustomField7=:CustomField7"
                            End If
                            If oCreditMemo.CustomField8 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", oCreditMemo.CustomField8))
                                strSQL &= ",CustomField8=:CustomField8"
                            End If
                            If oCreditMemo.CustomField9 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", oCreditMemo.CustomField9))
                                strSQL &= ",CustomField9=:CustomField9"
                            End If
                            ' The numbers in these names are only part of each column name; no
                            ' loop walks over them. A new custom field needs its own If block,
                            ' placed so that its parameter and its text keep the same relative
                            ' order.
                            If oCreditMemo.CustomField10 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", oCreditMemo.CustomField10))
                                strSQL &= ",CustomField10=:CustomField10"
                            End If
                            If oCreditMemo.CustomField11 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", oCreditMemo.CustomField11))
                                strSQL &= ",CustomField11=:CustomField11"
                            End If
                            If oCreditMemo.CustomField12 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", oCreditMemo.CustomField12))
                                strSQL &= ",CustomField12=:CustomField12"
                            End If
                            If oCreditMemo.CustomField13 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", oCreditMemo.CustomField13))
                                strSQL &= ",CustomField13=:CustomField13"
                            End If
                            If oCreditMemo.CustomField14 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", oCreditMemo.CustomField14))
                                strSQL &= ",CustomField14=:CustomField14"
                            End If
                            If oCreditMemo.CustomField15 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", oCreditMemo.CustomField15))
                                strSQL &= ",CustomField15=:CustomField15"
                            End If
                            ' LSData is written on every update, with no emptiness check, and
                            ' always with the fixed value bound here, so whatever was stored in it
                            ' before is overwritten. The insert branch never names LSData.
                            .Parameters.Add(New OracleParameter("LSData", ""))
                            strSQL &= ",LSData=:LSData"
                            ' The match is on the exact prefix 'UPDATE creditmemo Set ,', with the
                            ' capital S and single spaces. Changing the opening text above means
                            ' changing this string as well, or the stray comma would reach the
                            ' database. The Replace runs after LSData is appended, when the SET
                            ' list cannot be empty, and before UserData is appended. Nothing added
                            ' later can affect the prefix.
                            strSQL = strSQL.Replace("UPDATE creditmemo Set ,", "UPDATE creditmemo Set ")
                            ' UserData is the only header field written after the comma fix. It
                            ' carries its own leading comma and follows LSData, so when present
                            ' its placeholder and its parameter both come second to last, just
                            ' before TxnID.
                            If oCreditMemo.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", oCreditMemo.UserData))
                                strSQL &= ",UserData=:UserData"
                            End If
                            ' TxnID is added last because its placeholder is in the WHERE clause
                            ' at the end of the text. With positional binding, adding it any
                            ' earlier would shift every later value into the wrong SET item.
                            .Parameters.Add(New OracleParameter("TxnID", If(oCreditMemo.TxnID, "")))
                            ' The leading space separates the WHERE keyword from the last SET
                            ' item, which has no trailing space of its own.
                            strSQL &= " WHERE TxnID=:TxnID"
                            ' oConnOracle must already be open. Nothing in this method opens or
                            ' closes it.
                            .Connection = oConnOracle
                            ' CommandType.Text is also what a new command starts with. Setting it
                            ' here only states explicitly that the text is plain SQL and not a
                            ' stored procedure name.
                            .CommandType = CommandType.Text
                            ' The text is set only now, after the full SET list and the WHERE
                            ' clause are in place. Parameters were added while the text grew, so
                            ' both are complete and in matching order when the command runs.
                            .CommandText = strSQL
                        End With
                        ' The affected-row count is not checked, so gRowsUpdated grows by one even
                        ' if the UPDATE matched no row.
                        commandOracle.ExecuteNonQuery()
                        ' Disposed on success. On failure, the Catch disposes the same command
                        ' instead, so each path releases the update command before the next memo
                        ' starts.
                        commandOracle.Dispose()
                        ' Reached only after ExecuteNonQuery returns, so an update that throws is
                        ' not counted.
                        GlobalVariable.gRowsUpdated += 1
                    Else
                        ' Both lists start empty for each insert. The update branch does not touch
                        ' them, so without this reset their content from an earlier inserted memo
                        ' would be joined into this statement.
                        strSQLColumn = ""
                        strSQLValues = ""
                        ' The column list and the values list are built side by side and joined at
                        ' the end. Each field must add to both lists or to neither, in the same
                        ' order, and in the same order as its parameter.
                        strSQL = "INSERT INTO creditmemo ( "

                        ' A new command for the insert, built the same way as the update command.
                        ' It gets no connection or text until every field has been added and the
                        ' two lists have been joined.
                        commandOracle = New OracleCommand

                        With commandOracle
                            .Parameters.Clear()
                            ' TxnID opens both the column list and the values list without a
                            ' comma. Every later field starts with one; without TxnID, the
                            ' leading "," is trimmed from both lists when they are joined.
                            If oCreditMemo.TxnID <> "" Then
                                ' TxnID is both the first column and the first parameter of the
                                ' header insert. With TxnID, TimeCreated and TxnDate set, the
                                ' parameters are added in that order. The lists then read
                                ' 'TxnID,TimeCreated,TxnDate' and ':TxnID,:TimeCreated,:TxnDate'.
                                .Parameters.Add(New OracleParameter("TxnID", oCreditMemo.TxnID))
                                strSQLColumn &= "TxnID"
                                strSQLValues &= ":TxnID"
                            End If
                            ' TimeCreated on insert is parsed the same way as on update. The
                            ' insert and update are separate statements, so a memo first stored
                            ' without TimeCreated gets that column only if a later update supplies
                            ' it.
                            If oCreditMemo.TimeCreated <> "" Then
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oCreditMemo.TimeCreated, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",TimeCreated"
                                strSQLValues &= ",:TimeCreated"
                            End If
                            If oCreditMemo.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oCreditMemo.TimeModified, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",TimeModified"
                                strSQLValues &= ",:TimeModified"
                            End If
                            ' The insert writes the same header fields as the update, except
                            ' LSData. Keeping the two branches in step is manual: a field added to
                            ' one If chain is not written by the other until it is added there as
                            ' well.
                            If oCreditMemo.EditSequence <> "" Then
                                .Parameters.Add(New OracleParameter("EditSequence", oCreditMemo.EditSequence))
                                strSQLColumn &= ",EditSequence"
                                strSQLValues &= ",:EditSequence"
                            End If
                            If oCreditMemo.TxnNumber <> "" Then
                                .Parameters.Add(New OracleParameter("TxnNumber", oCreditMemo.TxnNumber))
                                strSQLColumn &= ",TxnNumber"
                                strSQLValues &= ",:TxnNumber"
                            End If
                            If oCreditMemo.CustomerRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_ListID", oCreditMemo.CustomerRef_ListID))
                                strSQLColumn &= ",CustomerRef_ListID"
                                strSQLValues &= ",:CustomerRef_ListID"
                            End If
                            If oCreditMemo.CustomerRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_FullName", oCreditMemo.CustomerRef_FullName))
                                strSQLColumn &= ",CustomerRef_FullName"
                                strSQLValues &= ",:CustomerRef_FullName"
                            End If
                            If oCreditMemo.ClassRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_ListID", oCreditMemo.ClassRef_ListID))
                                strSQLColumn &= ",ClassRef_ListID"
                                strSQLValues &= ",:ClassRef_ListID"
                            End If
                            If oCreditMemo.ClassRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_FullName", oCreditMemo.ClassRef_FullName))
                                strSQLColumn &= ",ClassRef_FullName"
                                strSQLValues &= ",:ClassRef_FullName"
                            End If
                            If oCreditMemo.ARAccountRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_ListID", oCreditMemo.ARAccountRef_ListID))
                                strSQLColumn &= ",ARAccountRef_ListID"
                                strSQLValues &= ",:ARAccountRef_ListID"
                            End If
                            If oCreditMemo.ARAccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_FullName", oCreditMemo.ARAccountRef_FullName))
                                strSQLColumn &= ",ARAccountRef_FullName"
                                strSQLValues &= ",:ARAccountRef_FullName"
                            End If
                            If oCreditMemo.TemplateRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("TemplateRef_ListID", oCreditMemo.TemplateRef_ListID))
                                strSQLColumn &= ",TemplateRef_ListID"
                                strSQLValues &= ",:TemplateRef_ListID"
                            End If
                            If oCreditMemo.TemplateRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("TemplateRef_FullName", oCreditMemo.TemplateRef_FullName))
                                strSQLColumn &= ",TemplateRef_FullName"
                                strSQLValues &= ",:TemplateRef_FullName"
                            End If
                            ' A date that fails here aborts the whole insert, so no header row is
                            ' created for this memo in this run.
                            If oCreditMemo.TxnDate <> "" Then
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(oCreditMemo.TxnDate, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",TxnDate"
                                strSQLValues &= ",:TxnDate"
                            End If
                            If oCreditMemo.RefNumber <> "" Then
                                .Parameters.Add(New OracleParameter("RefNumber", oCreditMemo.RefNumber))
                                strSQLColumn &= ",RefNumber"
                                strSQLValues &= ",:RefNumber"
                            End If
                            If oCreditMemo.BillAddress_Addr1 <> "" Then
                                .Parameters.Add(New OracleParameter(",BillAddress_Addr1", oCreditMemo.BillAddress_Addr1))
                                strSQLColumn &= ",BillAddress_Addr1"
                                strSQLValues &= ",:BillAddress_Addr1"
                            End If
                            ' The bill and ship address fields are listed in the same order as in
                            ' the update branch. This order matters only for matching parameters
                            ' to placeholders within the INSERT, not for matching the update.
                            If oCreditMemo.BillAddress_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr2", oCreditMemo.BillAddress_Addr2))
                                strSQLColumn &= ",BillAddress_Addr2"
                                strSQLValues &= ",:BillAddress_Addr2"
                            End If
                            If oCreditMemo.BillAddress_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr3", oCreditMemo.BillAddress_Addr3))
                                strSQLColumn &= ",BillAddress_Addr3"
                                strSQLValues &= ",:BillAddress_Addr3"
                            End If
                            If oCreditMemo.BillAddress_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr4", oCreditMemo.BillAddress_Addr4))
                                strSQLColumn &= ",BillAddress_Addr4"
                                strSQLValues &= ",:BillAddress_Addr4"
                            End If
                            If oCreditMemo.BillAddress_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr5", oCreditMemo.BillAddress_Addr5))
                                strSQLColumn &= ",BillAddress_Addr5"
                                strSQLValues &= ",:BillAddress_Addr5"
                            End If
                            If oCreditMemo.BillAddress_City <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_City", oCreditMemo.BillAddress_City))
                                strSQLColumn &= ",BillAddress_City"
                                strSQLValues &= ",:BillAddress_City"
                            End If
                            If oCreditMemo.BillAddress_State <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_State", oCreditMemo.BillAddress_State))
                                strSQLColumn &= ",BillAddress_State"
                                strSQLValues &= ",:BillAddress_State"
                            End If
                            If oCreditMemo.BillAddress_PostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_PostalCode", oCreditMemo.BillAddress_PostalCode))
                                strSQLColumn &= ",BillAddress_PostalCode"
                                strSQLValues &= ",:BillAddress_PostalCode"
                            End If
                            If oCreditMemo.BillAddress_Country <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Country", oCreditMemo.BillAddress_Country))
                                strSQLColumn &= ",BillAddress_Country"
                                strSQLValues &= ",:BillAddress_Country"
                            End If
                            ' Each address field adds one column and one placeholder. With City,
                            ' State and Note set, the column list gains
                            ' ',BillAddress_City,BillAddress_State,BillAddress_Note' and the
                            ' values list gains the same names with colons.
                            If oCreditMemo.BillAddress_Note <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Note", oCreditMemo.BillAddress_Note))
                                strSQLColumn &= ",BillAddress_Note"
                                strSQLValues &= ",:BillAddress_Note"
                            End If
                            If oCreditMemo.ShipAddress_Addr1 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr1", oCreditMemo.ShipAddress_Addr1))
                                strSQLColumn &= ",ShipAddress_Addr1"
                                strSQLValues &= ",:ShipAddress_Addr1"
                            End If
                            If oCreditMemo.ShipAddress_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr2", oCreditMemo.ShipAddress_Addr2))
                                strSQLColumn &= ",ShipAddress_Addr2"
                                strSQLValues &= ",:ShipAddress_Addr2"
                            End If
                            If oCreditMemo.ShipAddress_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr3", oCreditMemo.ShipAddress_Addr3))
                                strSQLColumn &= ",ShipAddress_Addr3"
                                strSQLValues &= ",:ShipAddress_Addr3"
                            End If
                            If oCreditMemo.ShipAddress_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr4", oCreditMemo.ShipAddress_Addr4))
                                strSQLColumn &= ",ShipAddress_Addr4"
                                strSQLValues &= ",:ShipAddress_Addr4"
                            End If
                            If oCreditMemo.ShipAddress_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr5", oCreditMemo.ShipAddress_Addr5))
                                strSQLColumn &= ",ShipAddress_Addr5"
                                strSQLValues &= ",:ShipAddress_Addr5"
                            End If
                            If oCreditMemo.ShipAddress_City <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_City", oCreditMemo.ShipAddress_City))
                                strSQLColumn &= ",ShipAddress_City"
                                strSQLValues &= ",:ShipAddress_City"
                            End If
                            If oCreditMemo.ShipAddress_State <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_State", oCreditMemo.ShipAddress_State))
                                strSQLColumn &= ",ShipAddress_State"
                                strSQLValues &= ",:ShipAddress_State"
                            End If
                            If oCreditMemo.ShipAddress_PostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", oCreditMemo.ShipAddress_PostalCode))
                                strSQLColumn &= ",ShipAddress_PostalCode"
                                strSQLValues &= ",:ShipAddress_PostalCode"
                            End If
                            If oCreditMemo.ShipAddress_Country <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Country", oCreditMemo.ShipAddress_Country))
                                strSQLColumn &= ",ShipAddress_Country"
                                strSQLValues &= ",:ShipAddress_Country"
                            End If
                            If oCreditMemo.ShipAddress_Note <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Note", oCreditMemo.ShipAddress_Note))
                                strSQLColumn &= ",ShipAddress_Note"
                                strSQLValues &= ",:ShipAddress_Note"
                            End If
                            If oCreditMemo.IsPending <> "" Then
                                .Parameters.Add(New OracleParameter("IsPending", oCreditMemo.IsPending))
                                strSQLColumn &= ",IsPending"
                                strSQLValues &= ",:IsPending"
                            End If
                            If oCreditMemo.PONumber <> "" Then
                                .Parameters.Add(New OracleParameter("PONumber", oCreditMemo.PONumber))
                                strSQLColumn &= ",PONumber"
                                strSQLValues &= ",:PONumber"
                            End If
                            If oCreditMemo.TermsRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("TermsRef_ListID", oCreditMemo.TermsRef_ListID))
                                strSQLColumn &= ",TermsRef_ListID"
                                strSQLValues &= ",:TermsRef_ListID"
                            End If
                            If oCreditMemo.TermsRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("TermsRef_FullName", oCreditMemo.TermsRef_FullName))
                                strSQLColumn &= ",TermsRef_FullName"
                                strSQLValues &= ",:TermsRef_FullName"
                            End If
                            If oCreditMemo.DueDate <> "" Then
                                .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(oCreditMemo.DueDate, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",DueDate"
                                strSQLValues &= ",:DueDate"
                            End If
                            If oCreditMemo.SalesRepRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_ListID", oCreditMemo.SalesRepRef_ListID))
                                strSQLColumn &= ",SalesRepRef_ListID"
                                strSQLValues &= ",:SalesRepRef_ListID"
                            End If
                            If oCreditMemo.SalesRepRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_FullName", oCreditMemo.SalesRepRef_FullName))
                                strSQLColumn &= ",SalesRepRef_FullName"
                                strSQLValues &= ",:SalesRepRef_FullName"
                            End If
                            If oCreditMemo.FOB <> "" Then
                                .Parameters.Add(New OracleParameter("FOB", oCreditMemo.FOB))
                                strSQLColumn &= ",FOB"
                                strSQLValues &= ",:FOB"
                            End If
                            If oCreditMemo.ShipDate <> "" Then
                                .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(oCreditMemo.ShipDate, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",ShipDate"
                                strSQLValues &= ",:ShipDate"
                            End If
                            If oCreditMemo.ShipMethodRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", oCreditMemo.ShipMethodRef_ListID))
                                strSQLColumn &= ",ShipMethodRef_ListID"
                                strSQLValues &= ",:ShipMethodRef_ListID"
                            End If
                            If oCreditMemo.ShipMethodRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", oCreditMemo.ShipMethodRef_FullName))
                                strSQLColumn &= ",ShipMethodRef_FullName"
                                strSQLValues &= ",:ShipMethodRef_FullName"
                            End If
                            ' Subtotal, SalesTaxPercentage, SalesTaxTotal, TotalAmount,
                            ' CreditRemaining, ExchangeRate and CreditRemainingInHomeCurrency are
                            ' the seven header decimals. Each is parsed only when non-empty. A
                            ' missing amount simply leaves its column out, but a malformed one
                            ' sends the memo to the Catch before the insert runs.
                            If oCreditMemo.Subtotal <> "" Then
                                .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(oCreditMemo.Subtotal, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",Subtotal"
                                strSQLValues &= ",:Subtotal"
                            End If
                            If oCreditMemo.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", oCreditMemo.ItemSalesTaxRef_ListID))
                                strSQLColumn &= ",ItemSalesTaxRef_ListID"
                                strSQLValues &= ",:ItemSalesTaxRef_ListID"
                            End If
                            If oCreditMemo.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", oCreditMemo.ItemSalesTaxRef_FullName))
                                strSQLColumn &= ",ItemSalesTaxRef_FullName"
                                strSQLValues &= ",:ItemSalesTaxRef_FullName"
                            End If
                            If oCreditMemo.SalesTaxPercentage <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(oCreditMemo.SalesTaxPercentage, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",SalesTaxPercentage"
                                strSQLValues &= ",:SalesTaxPercentage"
                            End If
                            If oCreditMemo.SalesTaxTotal <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(oCreditMemo.SalesTaxTotal, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",SalesTaxTotal"
                                strSQLValues &= ",:SalesTaxTotal"
                            End If
                            ' TotalAmount is parsed independently of Subtotal and SalesTaxTotal.
                            ' No sum is checked, so the stored totals are whatever the source
                            ' sent.
                            If oCreditMemo.TotalAmount <> "" Then
                                .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(oCreditMemo.TotalAmount, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",TotalAmount"
                                strSQLValues &= ",:TotalAmount"
                            End If
                            If oCreditMemo.CreditRemaining <> "" Then
                                .Parameters.Add(New OracleParameter("CreditRemaining", Convert.ToDecimal(oCreditMemo.CreditRemaining, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",CreditRemaining"
                                strSQLValues &= ",:CreditRemaining"
                            End If
                            If oCreditMemo.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID", oCreditMemo.CurrencyRef_ListID))
                                strSQLColumn &= ",CurrencyRef_ListID"
                                strSQLValues &= ",:CurrencyRef_ListID"
                            End If
                            If oCreditMemo.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName", oCreditMemo.CurrencyRef_FullName))
                                strSQLColumn &= ",CurrencyRef_FullName"
                                strSQLValues &= ",:CurrencyRef_FullName"
                            End If
                            ' On insert, ExchangeRate is bound as Decimal, the same as on update.
                            ' The stored value does not depend on which branch wrote the row.
                            If oCreditMemo.ExchangeRate <> "" Then
                                .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(oCreditMemo.ExchangeRate, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",ExchangeRate"
                                strSQLValues &= ",:ExchangeRate"
                            End If
                            If oCreditMemo.CreditRemainingInHomeCurrency <> "" Then
                                .Parameters.Add(New OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(oCreditMemo.CreditRemainingInHomeCurrency, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",CreditRemainingInHomeCurrency"
                                strSQLValues &= ",:CreditRemainingInHomeCurrency"
                            End If
                            If oCreditMemo.Memo <> "" Then
                                .Parameters.Add(New OracleParameter("Memo", oCreditMemo.Memo))
                                strSQLColumn &= ",Memo"
                                strSQLValues &= ",:Memo"
                            End If
                            If oCreditMemo.CustomerMsgRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", oCreditMemo.CustomerMsgRef_ListID))
                                strSQLColumn &= ",CustomerMsgRef_ListID"
                                strSQLValues &= ",:CustomerMsgRef_ListID"
                            End If
                            If oCreditMemo.CustomerMsgRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", oCreditMemo.CustomerMsgRef_FullName))
                                strSQLColumn &= ",CustomerMsgRef_FullName"
                                strSQLValues &= ",:CustomerMsgRef_FullName"
                            End If
                            If oCreditMemo.IsToBePrinted <> "" Then
                                .Parameters.Add(New OracleParameter("IsToBePrinted", oCreditMemo.IsToBePrinted))
                                strSQLColumn &= ",IsToBePrinted"
                                strSQLValues &= ",:IsToBePrinted"
                            End If
                            If oCreditMemo.IsToBeEmailed <> "" Then
                                .Parameters.Add(New OracleParameter("IsToBeEmailed", oCreditMemo.IsToBeEmailed))
                                strSQLColumn &= ",IsToBeEmailed"
                                strSQLValues &= ",:IsToBeEmailed"
                            End If
                            If oCreditMemo.IsTaxIncluded <> "" Then
                                .Parameters.Add(New OracleParameter("IsTaxIncluded", oCreditMemo.IsTaxIncluded))
                                strSQLColumn &= ",IsTaxIncluded"
                                strSQLValues &= ",:IsTaxIncluded"
                            End If
                            If oCreditMemo.CustSalesTaxCodeRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", oCreditMemo.CustSalesTaxCodeRef_ListID))
                                strSQLColumn &= ",CustSalesTaxCodeRef_ListID"
                                strSQLValues &= ",:CustSalesTaxCodeRef_ListID"
                            End If
                            If oCreditMemo.CustSalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", oCreditMemo.CustSalesTaxCodeRef_FullName))
                                strSQLColumn &= ",CustSalesTaxCodeRef_FullName"
                                strSQLValues &= ",:CustSalesTaxCodeRef_FullName"
                            End If
                            If oCreditMemo.Other <> "" Then
                                .Parameters.Add(New OracleParameter("Other", oCreditMemo.Other))
                                strSQLColumn &= ",Other"
                                strSQLValues &= ",:Other"
                            End If
                            ' ExternalGUID and the custom fields close the optional list before
                            ' UserData. None of them is converted; each is bound as its source
                            ' text.
                            If oCreditMemo.ExternalGUID <> "" Then
                                .Parameters.Add(New OracleParameter("ExternalGUID", oCreditMemo.ExternalGUID))
                                strSQLColumn &= ",ExternalGUID"
                                strSQLValues &= ",:ExternalGUID"
                            End If
                            If oCreditMemo.CustomField1 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField1", oCreditMemo.CustomField1))
                                strSQLColumn &= ",CustomField1"
                                strSQLValues &= ",:CustomField1"
                            End If
                            If oCreditMemo.CustomField2 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", oCreditMemo.CustomField2))
                                strSQLColumn &= ",CustomField2"
                                strSQLValues &= ",:CustomField2"
                            End If
                            If oCreditMemo.CustomField3 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", oCreditMemo.CustomField3))
                                strSQLColumn &= ",CustomField3"
                                strSQLValues &= ",:CustomField3"
                            End If
                            If oCreditMemo.CustomField4 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", oCreditMemo.CustomField4))
                                strSQLColumn &= ",CustomField4"
                                strSQLValues &= ",:CustomField4"
                            End If
                            If oCreditMemo.CustomField5 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", oCreditMemo.CustomField5))
                                strSQLColumn &= ",CustomField5"
                                strSQLValues &= ",:CustomField5"
                            End If
                            If oCreditMemo.CustomField6 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", oCreditMemo.CustomField6))
                                strSQLColumn &= ",CustomField6"
                                strSQLValues &= ",:CustomField6"
                            End If
                            If oCreditMemo.CustomField7 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", oCreditMemo.CustomField7))
                                strSQLColumn &= ",CustomField7"
                                strSQLValues &= ",:CustomField7"
                            End If
                            If oCreditMemo.CustomField8 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", oCreditMemo.CustomField8))
                                strSQLColumn &= ",CustomField8"
                                strSQLValues &= ",:CustomField8"
                            End If
                            If oCreditMemo.CustomField9 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", oCreditMemo.CustomField9))
                                strSQLColumn &= ",CustomField9"
                                strSQLValues &= ",:CustomField9"
                            End If
                            If oCreditMemo.CustomField10 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", oCreditMemo.CustomField10))
                                strSQLColumn &= ",CustomField10"
                                strSQLValues &= ",:CustomField10"
                            End If
                            If oCreditMemo.CustomField11 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", oCreditMemo.CustomField11))
                                strSQLColumn &= ",CustomField11"
                                strSQLValues &= ",:CustomField11"
                            End If
                            If oCreditMemo.CustomField12 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", oCreditMemo.CustomField12))
                                strSQLColumn &= ",CustomField12"
                                strSQLValues &= ",:CustomField12"
                            End If
                            If oCreditMemo.CustomField13 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", oCreditMemo.CustomField13))
                                strSQLColumn &= ",CustomField13"
                                strSQLValues &= ",:CustomField13"
                            End If
                            If oCreditMemo.CustomField14 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", oCreditMemo.CustomField14))
                                strSQLColumn &= ",CustomField14"
                                strSQLValues &= ",:CustomField14"
                            End If
                            If oCreditMemo.CustomField15 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", oCreditMemo.CustomField15))
                                strSQLColumn &= ",CustomField15"
                                strSQLValues &= ",:CustomField15"
                            End If
                            ' UserData is the last column of the insert. The insert names no
                            ' LSData column. If every field of a memo is empty, including TxnID,
                            ' both lists stay empty and the text becomes 'INSERT INTO creditmemo (
                            ' ) VALUES (  )'. The database rejects that statement, and the Catch
                            ' logs it.
                            If oCreditMemo.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", oCreditMemo.UserData))
                                strSQLColumn &= ",UserData"
                                strSQLValues &= ",:UserData"
                            End If
                            ' Joins the two lists. With only TxnID and TxnDate set, the text
                            ' becomes "INSERT INTO creditmemo ( TxnID,TxnDate ) VALUES (
                            ' :TxnID,:TxnDate )", and the parameters were added in that same
                            ' order.
                            strSQL += strSQLColumn.TrimStart(","c) + " ) VALUES ( " + strSQLValues.TrimStart(","c) + " )"
                            ' The connection and text are attached only after the join, so the
                            ' command never holds a partial statement.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = strSQL
                        End With
                        ' Each insert and update runs as a statement of its own. This method
                        ' begins no transaction, so a later memo's failure does not undo header
                        ' rows already written for earlier memos.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' Counted only after ExecuteNonQuery returns, so a failed insert is not
                        ' added to gRowsAdded.
                        GlobalVariable.gRowsAdded += 1
                    End If
                Catch ex As Exception
                    ' commandOracle points to whichever command was created last for this memo.
                    ' That is the COUNT command if ExecuteScalar threw, or the update or insert
                    ' command if building or running it failed. In the first case the count
                    ' command has not been disposed yet, so this call is what releases it.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    ' The logged text is the SQL with its placeholders, not the bound values.
                    ' strSQL is the last statement built for this memo; it is empty when the
                    ' failure came before any statement text was started.
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oCreditMemo.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                    ' Records the failure against TableNameQB in addition to the log entry. The
                    ' loop then continues with the next memo.
                    NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                End Try
            Next

        ' Header rows are written whatever this flag says; only the child tables depend on it.
        If gSupportSubTablesPopulate = False Then
            ' Returning here ends the method right after the header pass. Stored child rows are
            ' left as they were: nothing is deleted from, and nothing is inserted into,
            ' linkedtxnret, creditmemolineret or creditmemolinegroupret.
            Return
        End If


        ' Each child table gets its own pass over the whole list. A memo whose header write failed
        ' above is still visited here, so its child rows can be written even though its header row
        ' was not.
        For Each oCreditMemo In _creditMemoList

            ' A memo with an empty linked-transaction list skips this block. There is no cancel
            ' check for it, and the Else below only deletes the linked rows stored for it earlier.
            If oCreditMemo.linkedTxnList.Count > 0 Then
                ' The Try is per memo, as in the header pass. An error for one memo is logged, and
                ' the next memo's linked transactions are still processed.
                Try
                    ' Reached only for memos with at least one linked transaction; memos skipped
                    ' by the Count test never check for cancellation here.
                    If gCancel Then
                        ' Cancelling here, after the header pass, leaves every header written.
                        ' Some memos' linked rows are already replaced and others are not, and the
                        ' line and group passes do not run at all.
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    ' Children are replaced, not merged: rows stored for this memo's TxnID are
                    ' removed before the new ones are inserted. If an insert below throws, the
                    ' Catch ends this memo's list, so the rows after the failing one are not
                    ' inserted.
                    DeleteChildRecordFromDB("linkedtxnret", oCreditMemo.TxnID)


                    ' Raised once for each memo that has linked transactions, after its old rows
                    ' have been cleared and before the first new one is inserted.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' i and imax count only this memo's list, so progress restarts from 1 for each
                    ' memo in the sub-table passes. The header pass, by contrast, reports a
                    ' running total against gtotalRecord.
                    Dim i As Long = 0
                    ' imax is fixed before the loop. With three linked transactions, the events
                    ' read (1,3), (2,3), (3,3), and the next memo starts again at 1.
                    Dim imax As Long = oCreditMemo.linkedTxnList.Count
                    ' Rows are inserted in list order, one INSERT each. SeqNum is taken from each
                    ' row as supplied; it is not computed here from the row's position.
                    For Each oLinkedTxn In oCreditMemo.linkedTxnList
                        ' i counts rows reached, not rows stored, because it is incremented before
                        ' the insert runs.
                        i += 1
                        ' Raised before the insert, so a row that then fails has still been
                        ' reported as reached.
                        RaiseEvent RecordEvent(i, imax)
                        strSQLColumn = ""
                        strSQLValues = ""
                        ' strSQL is reset for each linked row. The Catch then logs only the
                        ' statement of the row that failed, or the part of it built before a parse
                        ' threw.
                        strSQL = "INSERT INTO linkedtxnret ( "

                        ' Each linked row gets a new command, disposed after its insert, so
                        ' parameters from one row never carry over to the next.
                        commandOracle = New OracleCommand

                        With commandOracle
                            .Parameters.Clear()
                            ' This is the linked transaction's own TxnID. It is not the memo's
                            ' TxnID that was used for the delete above.
                            If oLinkedTxn.TxnID <> "" Then
                                ' If TxnID is empty, this column is left out. With TxnType and
                                ' Amount present, the lists then start ',TxnType,Amount' and
                                ' ',:TxnType,:Amount', and the join trims the leading comma from
                                ' each.
                                .Parameters.Add(New OracleParameter("TxnID", oLinkedTxn.TxnID))
                                strSQLColumn &= "TxnID"
                                strSQLValues &= ":TxnID"
                            End If
                            If oLinkedTxn.TxnType <> "" Then
                                .Parameters.Add(New OracleParameter("TxnType", oLinkedTxn.TxnType))
                                strSQLColumn &= ",TxnType"
                                strSQLValues &= ",:TxnType"
                            End If
                            If oLinkedTxn.TxnDate <> "" Then
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(oLinkedTxn.TxnDate, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",TxnDate"
                                strSQLValues &= ",:TxnDate"
                            End If
                            If oLinkedTxn.RefNumber <> "" Then
                                .Parameters.Add(New OracleParameter("RefNumber", oLinkedTxn.RefNumber))
                                strSQLColumn &= ",RefNumber"
                                strSQLValues &= ",:RefNumber"
                            End If
                            If oLinkedTxn.LinkType <> "" Then
                                .Parameters.Add(New OracleParameter("LinkType", oLinkedTxn.LinkType))
                                strSQLColumn &= ",LinkType"
                                strSQLValues &= ",:LinkType"
                            End If
                            ' Amount is parsed as Decimal. '250.00' binds 250.00, and '-250.00'
                            ' binds a negative amount, since a sign is accepted.
                            If oLinkedTxn.Amount <> "" Then
                                .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(oLinkedTxn.Amount, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",Amount"
                                strSQLValues &= ",:Amount"
                            End If
                            ' PARENT_IDKEY is taken from the linked object as given. This method
                            ' does not set it from the memo. When it is empty, the row is stored
                            ' without that column.
                            If oLinkedTxn.PARENT_IDKEY <> "" Then
                                .Parameters.Add(New OracleParameter("PARENT_IDKEY", oLinkedTxn.PARENT_IDKEY))
                                strSQLColumn &= ",PARENT_IDKEY"
                                strSQLValues &= ",:PARENT_IDKEY"
                            End If
                            ' SeqNum is bound with no emptiness check, so it is part of every
                            ' child insert. Being added last, its placeholder is also last in
                            ' VALUES, as positional binding requires.
                            .Parameters.Add(New OracleParameter("SeqNum", oLinkedTxn.SeqNum))
                            strSQLColumn &= ",SeqNum"
                            strSQLValues &= ",:SeqNum"
                            ' Example with four fields present: "INSERT INTO linkedtxnret (
                            ' TxnID,TxnType,Amount,SeqNum ) VALUES (
                            ' :TxnID,:TxnType,:Amount,:SeqNum )".
                            strSQL += strSQLColumn.TrimStart(","c) + " ) VALUES ( " + strSQLValues.TrimStart(","c) + " )"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = strSQL
                        End With
                        ' No counter is raised for child rows. gRowsAdded and gRowsUpdated count
                        ' header rows only.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                    Next
                Catch ex As Exception
                    ' When the failure is in an insert, this disposes that row's command before
                    ' the log entry is written.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    ' The log names the memo's TxnID, not the linked transaction's. The failing
                    ' row is identified only by the SQL text after it, which shows its
                    ' placeholders but not its bound values.
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oCreditMemo.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                    ' NewError is given TableNameQB and the message, not the memo's TxnID. The
                    ' TxnID appears only in the log entry above.
                    NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                End Try
            Else
                ' Reached for a memo with no linked transactions even when gCancel is set, because
                ' the cancel test sits in the other branch. The delete also runs for a memo whose
                ' header write failed in the first pass.
                DeleteChildRecordFromDB("linkedtxnret", oCreditMemo.TxnID)
            End If
        Next
        ' The line pass starts only after every memo's linked transactions are done. Cancelling
        ' during it leaves linked rows replaced for all memos but lines replaced for only some.
        For Each oCreditMemo In _creditMemoList

            ' Same rule as the linked pass: an empty line list only deletes the top-level lines
            ' stored for this memo.
            If oCreditMemo.creditMemoLineRetList.Count > 0 Then
                ' Per-memo Try, as in the linked pass. DeleteChildRecordFromDB is inside it, so a
                ' failing delete is logged and this memo's lines are not inserted.
                Try
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    ' Clears the memo's top-level lines, keyed by the memo's TxnID. Lines nested
                    ' in a group go to the same table but are cleared in the group pass, keyed by
                    ' the group's TxnLineID.
                    DeleteChildRecordFromDB("creditmemolineret", oCreditMemo.TxnID)


                    ' One status event for each memo that has lines. The counters i and imax that
                    ' follow describe this memo's lines only.
                    RaiseEvent StatusEvent("Sending to database: CreditMemoLineRet")
                    Dim i As Long = 0
                    Dim imax As Long = oCreditMemo.creditMemoLineRetList.Count
                    For Each oCreditMemoLineRet In oCreditMemo.creditMemoLineRetList
                        i += 1
                        RaiseEvent RecordEvent(i, imax)
                        strSQLColumn = ""
                        strSQLValues = ""
                        ' This table name must match the one in the delete above and the one in
                        ' the nested-line insert of the group pass, because both kinds of line
                        ' share creditmemolineret.
                        strSQL = "INSERT INTO creditmemolineret ( "

                        commandOracle = New OracleCommand

                        With commandOracle
                            .Parameters.Clear()
                            ' TxnLineID opens both lists without a comma. Every later field starts
                            ' with one; without TxnLineID, the leading "," is trimmed when the
                            ' lists are joined. The same holds for the first field of the
                            ' linked-transaction, group and nested-line inserts.
                            If oCreditMemoLineRet.TxnLineID <> "" Then
                                ' TxnLineID is stored as given. The group pass uses a group's
                                ' TxnLineID as the key for clearing nested lines, so keys of
                                ' top-level and nested lines live side by side in this table.
                                .Parameters.Add(New OracleParameter("TxnLineID", oCreditMemoLineRet.TxnLineID))
                                strSQLColumn &= "TxnLineID"
                                strSQLValues &= ":TxnLineID"
                            End If
                            ' The item reference pair follows the header rule. ListID and FullName
                            ' are tested separately, and each adds one column, one placeholder and
                            ' one parameter.
                            If oCreditMemoLineRet.ItemRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ItemRef_ListID", oCreditMemoLineRet.ItemRef_ListID))
                                strSQLColumn &= ",ItemRef_ListID"
                                strSQLValues &= ",:ItemRef_ListID"
                            End If
                            If oCreditMemoLineRet.ItemRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ItemRef_FullName", oCreditMemoLineRet.ItemRef_FullName))
                                strSQLColumn &= ",ItemRef_FullName"
                                strSQLValues &= ",:ItemRef_FullName"
                            End If
                            If oCreditMemoLineRet.Desc <> "" Then
                                ' The source property Desc is written to the Description column;
                                ' the placeholder is named after the column.
                                .Parameters.Add(New OracleParameter("Description", oCreditMemoLineRet.Desc))
                                strSQLColumn &= ",Description"
                                strSQLValues &= ",:Description"
                            End If
                            ' Quantity is parsed as Decimal, so '2.5' keeps its fraction, and '-1'
                            ' binds -1 because a sign is accepted.
                            If oCreditMemoLineRet.Quantity <> "" Then
                                .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(oCreditMemoLineRet.Quantity, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",Quantity"
                                strSQLValues &= ",:Quantity"
                            End If
                            ' UnitOfMeasure is text. No check ties it to the override set
                            ' reference below.
                            If oCreditMemoLineRet.UnitOfMeasure <> "" Then
                                .Parameters.Add(New OracleParameter("UnitOfMeasure", oCreditMemoLineRet.UnitOfMeasure))
                                strSQLColumn &= ",UnitOfMeasure"
                                strSQLValues &= ",:UnitOfMeasure"
                            End If
                            If oCreditMemoLineRet.OverrideUOMSetRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", oCreditMemoLineRet.OverrideUOMSetRef_ListID))
                                strSQLColumn &= ",OverrideUOMSetRef_ListID"
                                strSQLValues &= ",:OverrideUOMSetRef_ListID"
                            End If
                            If oCreditMemoLineRet.OverrideUOMSetRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", oCreditMemoLineRet.OverrideUOMSetRef_FullName))
                                strSQLColumn &= ",OverrideUOMSetRef_FullName"
                                strSQLValues &= ",:OverrideUOMSetRef_FullName"
                            End If
                            ' Rate and RatePercent are separate columns, parsed separately. A line
                            ' with both stores both, and neither is derived from the other or from
                            ' Amount.
                            If oCreditMemoLineRet.Rate <> "" Then
                                .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(oCreditMemoLineRet.Rate, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",Rate"
                                strSQLValues &= ",:Rate"
                            End If
                            ' RatePercent is stored as the number given: '15' binds 15, not 0.15,
                            ' because no scaling is applied.
                            If oCreditMemoLineRet.RatePercent <> "" Then
                                .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(oCreditMemoLineRet.RatePercent, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",RatePercent"
                                strSQLValues &= ",:RatePercent"
                            End If
                            If oCreditMemoLineRet.ClassRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_ListID", oCreditMemoLineRet.ClassRef_ListID))
                                strSQLColumn &= ",ClassRef_ListID"
                                strSQLValues &= ",:ClassRef_ListID"
                            End If
                            If oCreditMemoLineRet.ClassRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_FullName", oCreditMemoLineRet.ClassRef_FullName))
                                strSQLColumn &= ",ClassRef_FullName"
                                strSQLValues &= ",:ClassRef_FullName"
                            End If
                            ' Amount is not computed from Quantity and Rate here. With Quantity
                            ' '2', Rate '10.00' and Amount '19.00', the row stores all three
                            ' exactly as sent.
                            If oCreditMemoLineRet.Amount <> "" Then
                                .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(oCreditMemoLineRet.Amount, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",Amount"
                                strSQLValues &= ",:Amount"
                            End If
                            ' TaxAmount is parsed like Amount. A line without tax data simply
                            ' leaves the column out.
                            If oCreditMemoLineRet.TaxAmount <> "" Then
                                .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(oCreditMemoLineRet.TaxAmount, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",TaxAmount"
                                strSQLValues &= ",:TaxAmount"
                            End If
                            ' The site and site-location references are two more independent
                            ' pairs. A location can be stored without its site, and the reverse.
                            If oCreditMemoLineRet.InvSiteRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("InvSiteRef_ListID", oCreditMemoLineRet.InvSiteRef_ListID))
                                strSQLColumn &= ",InvSiteRef_ListID"
                                strSQLValues &= ",:InvSiteRef_ListID"
                            End If
                            If oCreditMemoLineRet.InvSiteRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("InvSiteRef_FullName", oCreditMemoLineRet.InvSiteRef_FullName))
                                strSQLColumn &= ",InvSiteRef_FullName"
                                strSQLValues &= ",:InvSiteRef_FullName"
                            End If
                            If oCreditMemoLineRet.InvSiteLocRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", oCreditMemoLineRet.InvSiteLocRef_ListID))
                                strSQLColumn &= ",InvSiteLocRef_ListID"
                                strSQLValues &= ",:InvSiteLocRef_ListID"
                            End If
                            If oCreditMemoLineRet.InvSiteLocRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", oCreditMemoLineRet.InvSiteLocRef_FullName))
                                strSQLColumn &= ",InvSiteLocRef_FullName"
                                strSQLValues &= ",:InvSiteLocRef_FullName"
                            End If
                            ' SerialNumber and LotNumber are text. Both are optional, and neither
                            ' is checked against the other.
                            If oCreditMemoLineRet.SerialNumber <> "" Then
                                .Parameters.Add(New OracleParameter("SerialNumber", oCreditMemoLineRet.SerialNumber))
                                strSQLColumn &= ",SerialNumber"
                                strSQLValues &= ",:SerialNumber"
                            End If
                            If oCreditMemoLineRet.LotNumber <> "" Then
                                .Parameters.Add(New OracleParameter("LotNumber", oCreditMemoLineRet.LotNumber))
                                strSQLColumn &= ",LotNumber"
                                strSQLValues &= ",:LotNumber"
                            End If
                            If oCreditMemoLineRet.ServiceDate <> "" Then
                                .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(oCreditMemoLineRet.ServiceDate, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",ServiceDate"
                                strSQLValues &= ",:ServiceDate"
                            End If
                            If oCreditMemoLineRet.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oCreditMemoLineRet.SalesTaxCodeRef_ListID))
                                strSQLColumn &= ",SalesTaxCodeRef_ListID"
                                strSQLValues &= ",:SalesTaxCodeRef_ListID"
                            End If
                            If oCreditMemoLineRet.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oCreditMemoLineRet.SalesTaxCodeRef_FullName))
                                strSQLColumn &= ",SalesTaxCodeRef_FullName"
                                strSQLValues &= ",:SalesTaxCodeRef_FullName"
                            End If
                            If oCreditMemoLineRet.IsTaxable <> "" Then
                                .Parameters.Add(New OracleParameter("IsTaxable", oCreditMemoLineRet.IsTaxable))
                                strSQLColumn &= ",IsTaxable"
                                strSQLValues &= ",:IsTaxable"
                            End If
                            ' Other1 and Other2 are free text and map to columns of the same
                            ' names.
                            If oCreditMemoLineRet.Other1 <> "" Then
                                .Parameters.Add(New OracleParameter("Other1", oCreditMemoLineRet.Other1))
                                strSQLColumn &= ",Other1"
                                strSQLValues &= ",:Other1"
                            End If
                            If oCreditMemoLineRet.Other2 <> "" Then
                                .Parameters.Add(New OracleParameter("Other2", oCreditMemoLineRet.Other2))
                                strSQLColumn &= ",Other2"
                                strSQLValues &= ",:Other2"
                            End If
                            ' The card fields follow the same non-empty rule as every other field
                            ' and are bound as their source strings.
                            If oCreditMemoLineRet.CCTII_CreditCardNumber <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardNumber", oCreditMemoLineRet.CCTII_CreditCardNumber))
                                strSQLColumn &= ",CCTII_CreditCardNumber"
                                strSQLValues &= ",:CCTII_CreditCardNumber"
                            End If
                            ' The expiration month is text, so '07' keeps its leading zero. No
                            ' numeric range check is made.
                            If oCreditMemoLineRet.CCTII_ExpirationMonth <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_ExpirationMonth", oCreditMemoLineRet.CCTII_ExpirationMonth))
                                strSQLColumn &= ",CCTII_ExpirationMonth"
                                strSQLValues &= ",:CCTII_ExpirationMonth"
                            End If
                            ' The expiration year is likewise stored as given, whether it has two
                            ' digits or four.
                            If oCreditMemoLineRet.CCTII_ExpirationYear <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_ExpirationYear", oCreditMemoLineRet.CCTII_ExpirationYear))
                                strSQLColumn &= ",CCTII_ExpirationYear"
                                strSQLValues &= ",:CCTII_ExpirationYear"
                            End If
                            If oCreditMemoLineRet.CCTII_NameOnCard <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_NameOnCard", oCreditMemoLineRet.CCTII_NameOnCard))
                                strSQLColumn &= ",CCTII_NameOnCard"
                                strSQLValues &= ",:CCTII_NameOnCard"
                            End If
                            If oCreditMemoLineRet.CCTII_CreditCardAddress <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardAddress", oCreditMemoLineRet.CCTII_CreditCardAddress))
                                strSQLColumn &= ",CCTII_CreditCardAddress"
                                strSQLValues &= ",:CCTII_CreditCardAddress"
                            End If
                            If oCreditMemoLineRet.CCTII_CreditCardPostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardPostalCode", oCreditMemoLineRet.CCTII_CreditCardPostalCode))
                                strSQLColumn &= ",CCTII_CreditCardPostalCode"
                                strSQLValues &= ",:CCTII_CreditCardPostalCode"
                            End If
                            If oCreditMemoLineRet.CCTII_CommercialCardCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CommercialCardCode", oCreditMemoLineRet.CCTII_CommercialCardCode))
                                strSQLColumn &= ",CCTII_CommercialCardCode"
                                strSQLValues &= ",:CCTII_CommercialCardCode"
                            End If
                            If oCreditMemoLineRet.CCTII_TransactionMode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_TransactionMode", oCreditMemoLineRet.CCTII_TransactionMode))
                                strSQLColumn &= ",CCTII_TransactionMode"
                                strSQLValues &= ",:CCTII_TransactionMode"
                            End If
                            If oCreditMemoLineRet.CCTII_CreditCardTxnType <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardTxnType", oCreditMemoLineRet.CCTII_CreditCardTxnType))
                                strSQLColumn &= ",CCTII_CreditCardTxnType"
                                strSQLValues &= ",:CCTII_CreditCardTxnType"
                            End If
                            ' The result fields from CCTRI_ResultCode onward are text, except
                            ' CCTRI_TxnAuthorizationTime. Codes are bound without parsing even
                            ' when they look numeric.
                            If oCreditMemoLineRet.CCTRI_ResultCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ResultCode", oCreditMemoLineRet.CCTRI_ResultCode))
                                strSQLColumn &= ",CCTRI_ResultCode"
                                strSQLValues &= ",:CCTRI_ResultCode"
                            End If
                            If oCreditMemoLineRet.CCTRI_ResultMessage <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ResultMessage", oCreditMemoLineRet.CCTRI_ResultMessage))
                                strSQLColumn &= ",CCTRI_ResultMessage"
                                strSQLValues &= ",:CCTRI_ResultMessage"
                            End If
                            If oCreditMemoLineRet.CCTRI_CreditCardTransID <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_CreditCardTransID", oCreditMemoLineRet.CCTRI_CreditCardTransID))
                                strSQLColumn &= ",CCTRI_CreditCardTransID"
                                strSQLValues &= ",:CCTRI_CreditCardTransID"
                            End If
                            If oCreditMemoLineRet.CCTRI_MerchantAccountNumber <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_MerchantAccountNumber", oCreditMemoLineRet.CCTRI_MerchantAccountNumber))
                                strSQLColumn &= ",CCTRI_MerchantAccountNumber"
                                strSQLValues &= ",:CCTRI_MerchantAccountNumber"
                            End If
                            If oCreditMemoLineRet.CCTRI_AuthorizationCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_AuthorizationCode", oCreditMemoLineRet.CCTRI_AuthorizationCode))
                                strSQLColumn &= ",CCTRI_AuthorizationCode"
                                strSQLValues &= ",:CCTRI_AuthorizationCode"
                            End If
                            If oCreditMemoLineRet.CCTRI_AVSStreet <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_AVSStreet", oCreditMemoLineRet.CCTRI_AVSStreet))
                                strSQLColumn &= ",CCTRI_AVSStreet"
                                strSQLValues &= ",:CCTRI_AVSStreet"
                            End If
                            If oCreditMemoLineRet.CCTRI_AVSZip <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_AVSZip", oCreditMemoLineRet.CCTRI_AVSZip))
                                strSQLColumn &= ",CCTRI_AVSZip"
                                strSQLValues &= ",:CCTRI_AVSZip"
                            End If
                            If oCreditMemoLineRet.CCTRI_CardSecurityCodeMatch <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_CardSecurityCodeMatch", oCreditMemoLineRet.CCTRI_CardSecurityCodeMatch))
                                strSQLColumn &= ",CCTRI_CardSecurityCodeMatch"
                                strSQLValues &= ",:CCTRI_CardSecurityCodeMatch"
                            End If
                            If oCreditMemoLineRet.CCTRI_ReconBatchID <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ReconBatchID", oCreditMemoLineRet.CCTRI_ReconBatchID))
                                strSQLColumn &= ",CCTRI_ReconBatchID"
                                strSQLValues &= ",:CCTRI_ReconBatchID"
                            End If
                            If oCreditMemoLineRet.CCTRI_PaymentGroupingCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_PaymentGroupingCode", oCreditMemoLineRet.CCTRI_PaymentGroupingCode))
                                strSQLColumn &= ",CCTRI_PaymentGroupingCode"
                                strSQLValues &= ",:CCTRI_PaymentGroupingCode"
                            End If
                            If oCreditMemoLineRet.CCTRI_PaymentStatus <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_PaymentStatus", oCreditMemoLineRet.CCTRI_PaymentStatus))
                                strSQLColumn &= ",CCTRI_PaymentStatus"
                                strSQLValues &= ",:CCTRI_PaymentStatus"
                            End If
                            If oCreditMemoLineRet.CCTRI_TxnAuthorizationTime <> "" Then
                                ' The only date among the card fields. It is parsed like the other
                                ' dates, so an unparseable value ends the rest of this memo's line
                                ' list.
                                .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oCreditMemoLineRet.CCTRI_TxnAuthorizationTime, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",CCTRI_TxnAuthorizationTime"
                                strSQLValues &= ",:CCTRI_TxnAuthorizationTime"
                            End If
                            ' The authorization stamp is text, unlike the authorization time just
                            ' above, so it cannot fail at the parse stage.
                            If oCreditMemoLineRet.CCTRI_TxnAuthorizationStamp <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationStamp", oCreditMemoLineRet.CCTRI_TxnAuthorizationStamp))
                                strSQLColumn &= ",CCTRI_TxnAuthorizationStamp"
                                strSQLValues &= ",:CCTRI_TxnAuthorizationStamp"
                            End If
                            If oCreditMemoLineRet.CCTRI_ClientTransID <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ClientTransID", oCreditMemoLineRet.CCTRI_ClientTransID))
                                strSQLColumn &= ",CCTRI_ClientTransID"
                                strSQLValues &= ",:CCTRI_ClientTransID"
                            End If
                            ' The line's fifteen custom fields mirror the header's and follow the
                            ' same per-field rule. A line may carry some, all or none of them.
                            If oCreditMemoLineRet.CustomField1 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField1", oCreditMemoLineRet.CustomField1))
                                strSQLColumn &= ",CustomField1"
                                strSQLValues &= ",:CustomField1"
                            End If
                            If oCreditMemoLineRet.CustomField2 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", oCreditMemoLineRet.CustomField2))
                                strSQLColumn &= ",CustomField2"
                                strSQLValues &= ",:CustomField2"
                            End If
                            If oCreditMemoLineRet.CustomField3 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", oCreditMemoLineRet.CustomField3))
                                strSQLColumn &= ",CustomField3"
                                strSQLValues &= ",:CustomField3"
                            End If
                            If oCreditMemoLineRet.CustomField4 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", oCreditMemoLineRet.CustomField4))
                                strSQLColumn &= ",CustomField4"
                                strSQLValues &= ",:CustomField4"
                            End If
                            If oCreditMemoLineRet.CustomField5 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", oCreditMemoLineRet.CustomField5))
                                strSQLColumn &= ",CustomField5"
                                strSQLValues &= ",:CustomField5"
                            End If
                            If oCreditMemoLineRet.CustomField6 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", oCreditMemoLineRet.CustomField6))
                                strSQLColumn &= ",CustomField6"
                                strSQLValues &= ",:CustomField6"
                            End If
                            If oCreditMemoLineRet.CustomField7 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", oCreditMemoLineRet.CustomField7))
                                strSQLColumn &= ",CustomField7"
                                strSQLValues &= ",:CustomField7"
                            End If
                            If oCreditMemoLineRet.CustomField8 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", oCreditMemoLineRet.CustomField8))
                                strSQLColumn &= ",CustomField8"
                                strSQLValues &= ",:CustomField8"
                            End If
                            If oCreditMemoLineRet.CustomField9 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", oCreditMemoLineRet.CustomField9))
                                strSQLColumn &= ",CustomField9"
                                strSQLValues &= ",:CustomField9"
                            End If
                            If oCreditMemoLineRet.CustomField10 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", oCreditMemoLineRet.CustomField10))
                                strSQLColumn &= ",CustomField10"
                                strSQLValues &= ",:CustomField10"
                            End If
                            If oCreditMemoLineRet.CustomField11 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", oCreditMemoLineRet.CustomField11))
                                strSQLColumn &= ",CustomField11"
                                strSQLValues &= ",:CustomField11"
                            End If
                            If oCreditMemoLineRet.CustomField12 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", oCreditMemoLineRet.CustomField12))
                                strSQLColumn &= ",CustomField12"
                                strSQLValues &= ",:CustomField12"
                            End If
                            If oCreditMemoLineRet.CustomField13 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", oCreditMemoLineRet.CustomField13))
                                strSQLColumn &= ",CustomField13"
                                strSQLValues &= ",:CustomField13"
                            End If
                            If oCreditMemoLineRet.CustomField14 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", oCreditMemoLineRet.CustomField14))
                                strSQLColumn &= ",CustomField14"
                                strSQLValues &= ",:CustomField14"
                            End If
                            If oCreditMemoLineRet.CustomField15 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", oCreditMemoLineRet.CustomField15))
                                strSQLColumn &= ",CustomField15"
                                strSQLValues &= ",:CustomField15"
                            End If
                            ' Both parent keys are optional, so a line may be stored with either,
                            ' both or neither.
                            If oCreditMemoLineRet.PARENT_IDKEY <> "" Then
                                .Parameters.Add(New OracleParameter("PARENT_IDKEY", oCreditMemoLineRet.PARENT_IDKEY))
                                strSQLColumn &= ",PARENT_IDKEY"
                                strSQLValues &= ",:PARENT_IDKEY"
                            End If
                            If oCreditMemoLineRet.GroupPARENT_IDKEY <> "" Then
                                .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", oCreditMemoLineRet.GroupPARENT_IDKEY))
                                strSQLColumn &= ",GroupPARENT_IDKEY"
                                strSQLValues &= ",:GroupPARENT_IDKEY"
                            End If
                            ' SeqNum closes every line insert, with or without the parent keys
                            ' before it, so its placeholder is last in both lists.
                            .Parameters.Add(New OracleParameter("SeqNum", oCreditMemoLineRet.SeqNum))
                            strSQLColumn &= ",SeqNum"
                            strSQLValues &= ",:SeqNum"
                            ' Example: "INSERT INTO creditmemolineret (
                            ' TxnLineID,ItemRef_ListID,Quantity,Amount,SeqNum ) VALUES (
                            ' :TxnLineID,:ItemRef_ListID,:Quantity,:Amount,:SeqNum )".
                            strSQL += strSQLColumn.TrimStart(","c) + " ) VALUES ( " + strSQLValues.TrimStart(","c) + " )"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = strSQL
                        End With
                        ' Runs one line insert. Rows already inserted for this memo stay in the
                        ' table if a later line fails, because nothing here rolls them back.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                    Next
                Catch ex As Exception
                    ' Same handling as the linked pass. The failing command is disposed, the
                    ' memo's TxnID and the last statement text go to the log, and the loop moves
                    ' on to the next memo.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oCreditMemo.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                End Try
            Else
                ' The key passed is the memo's TxnID. Nested lines are cleared in the group pass,
                ' using each group's TxnLineID.
                DeleteChildRecordFromDB("creditmemolineret", oCreditMemo.TxnID)
            End If
        Next
        ' The group pass runs last. Within it, each group's nested lines are written right after
        ' that group. For one memo, the write order is a group, then its lines, then the next
        ' group, then its lines.
        For Each oCreditMemo In _creditMemoList

            ' Same rule: a memo with no groups only has the group rows stored for it earlier
            ' deleted.
            If oCreditMemo.creditMemoLineGroupRetList.Count > 0 Then
                ' The Try spans the group delete and four steps for every group: insert the group,
                ' dispose its command, clear its nested lines, and insert them.
                Try
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    ' Group rows for this memo are cleared by its TxnID before any are inserted.
                    DeleteChildRecordFromDB("creditmemolinegroupret", oCreditMemo.TxnID)


                    RaiseEvent StatusEvent("Sending to database: CreditMemoLineGroupRet")
                    Dim i As Long = 0
                    ' imax counts groups. With two groups of five nested lines each, handlers see
                    ' (1,2) and (2,2), and nothing for the ten lines.
                    Dim imax As Long = oCreditMemo.creditMemoLineGroupRetList.Count
                    For Each oCreditMemoLineGroupRet In oCreditMemo.creditMemoLineGroupRetList
                        i += 1
                        RaiseEvent RecordEvent(i, imax)
                        strSQLColumn = ""
                        strSQLValues = ""
                        ' Reset for each group, because strSQL still holds the last nested line's
                        ' statement from the previous group.
                        strSQL = "INSERT INTO creditmemolinegroupret ( "

                        commandOracle = New OracleCommand

                        With commandOracle
                            .Parameters.Clear()
                            ' The group's TxnLineID is used twice: it is stored in this row and,
                            ' after the insert, passed as the key that clears its nested lines. If
                            ' it is empty, the column is left out here and an empty key is passed
                            ' to that call.
                            If oCreditMemoLineGroupRet.TxnLineID <> "" Then
                                .Parameters.Add(New OracleParameter("TxnLineID", oCreditMemoLineGroupRet.TxnLineID))
                                strSQLColumn &= "TxnLineID"
                                strSQLValues &= ":TxnLineID"
                            End If
                            If oCreditMemoLineGroupRet.ItemGroupRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", oCreditMemoLineGroupRet.ItemGroupRef_ListID))
                                strSQLColumn &= ",ItemGroupRef_ListID"
                                strSQLValues &= ",:ItemGroupRef_ListID"
                            End If
                            If oCreditMemoLineGroupRet.ItemGroupRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", oCreditMemoLineGroupRet.ItemGroupRef_FullName))
                                strSQLColumn &= ",ItemGroupRef_FullName"
                                strSQLValues &= ",:ItemGroupRef_FullName"
                            End If
                            If oCreditMemoLineGroupRet.Desc <> "" Then
                                .Parameters.Add(New OracleParameter("Description", oCreditMemoLineGroupRet.Desc))
                                strSQLColumn &= ",Description"
                                strSQLValues &= ",:Description"
                            End If
                            ' The group's Quantity is parsed as Decimal and stored for the group.
                            ' It is not applied to the quantities of the nested lines.
                            If oCreditMemoLineGroupRet.Quantity <> "" Then
                                .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(oCreditMemoLineGroupRet.Quantity, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",Quantity"
                                strSQLValues &= ",:Quantity"
                            End If
                            If oCreditMemoLineGroupRet.IsPrintItemsInGroup <> "" Then
                                .Parameters.Add(New OracleParameter("IsPrintItemsInGroup", oCreditMemoLineGroupRet.IsPrintItemsInGroup))
                                strSQLColumn &= ",IsPrintItemsInGroup"
                                strSQLValues &= ",:IsPrintItemsInGroup"
                            End If
                            ' The group's TotalAmount is stored as sent. It is not compared with
                            ' the sum of its nested lines' amounts.
                            If oCreditMemoLineGroupRet.TotalAmount <> "" Then
                                .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(oCreditMemoLineGroupRet.TotalAmount, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",TotalAmount"
                                strSQLValues &= ",:TotalAmount"
                            End If
                            ' A bad ServiceDate on a group stops the build before the group
                            ' insert, so neither this group nor its nested lines are written.
                            If oCreditMemoLineGroupRet.ServiceDate <> "" Then
                                .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(oCreditMemoLineGroupRet.ServiceDate, CultureInfo.InvariantCulture)))
                                strSQLColumn &= ",ServiceDate"
                                strSQLValues &= ",:ServiceDate"
                            End If
                            If oCreditMemoLineGroupRet.OverrideUOMSetRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", oCreditMemoLineGroupRet.OverrideUOMSetRef_ListID))
                                strSQLColumn &= ",OverrideUOMSetRef_ListID"
                                strSQLValues &= ",:OverrideUOMSetRef_ListID"
                            End If
                            If oCreditMemoLineGroupRet.OverrideUOMSetRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", oCreditMemoLineGroupRet.OverrideUOMSetRef_FullName))
                                strSQLColumn &= ",OverrideUOMSetRef_FullName"
                                strSQLValues &= ",:OverrideUOMSetRef_FullName"
                            End If
                            If oCreditMemoLineGroupRet.UnitOfMeasure <> "" Then
                                .Parameters.Add(New OracleParameter("UnitOfMeasure", oCreditMemoLineGroupRet.UnitOfMeasure))
                                strSQLColumn &= ",UnitOfMeasure"
                                strSQLValues &= ",:UnitOfMeasure"
                            End If
                            ' The group custom fields follow the same per-field rule as the line
                            ' and header custom fields.
                            If oCreditMemoLineGroupRet.CustomField1 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField1", oCreditMemoLineGroupRet.CustomField1))
                                strSQLColumn &= ",CustomField1"
                                strSQLValues &= ",:CustomField1"
                            End If
                            If oCreditMemoLineGroupRet.CustomField2 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", oCreditMemoLineGroupRet.CustomField2))
                                strSQLColumn &= ",CustomField2"
                                strSQLValues &= ",:CustomField2"
                            End If
                            If oCreditMemoLineGroupRet.CustomField3 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", oCreditMemoLineGroupRet.CustomField3))
                                strSQLColumn &= ",CustomField3"
                                strSQLValues &= ",:CustomField3"
                            End If
                            If oCreditMemoLineGroupRet.CustomField4 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", oCreditMemoLineGroupRet.CustomField4))
                                strSQLColumn &= ",CustomField4"
                                strSQLValues &= ",:CustomField4"
                            End If
                            If oCreditMemoLineGroupRet.CustomField5 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", oCreditMemoLineGroupRet.CustomField5))
                                strSQLColumn &= ",CustomField5"
                                strSQLValues &= ",:CustomField5"
                            End If
                            If oCreditMemoLineGroupRet.CustomField6 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", oCreditMemoLineGroupRet.CustomField6))
                                strSQLColumn &= ",CustomField6"
                                strSQLValues &= ",:CustomField6"
                            End If
                            If oCreditMemoLineGroupRet.CustomField7 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", oCreditMemoLineGroupRet.CustomField7))
                                strSQLColumn &= ",CustomField7"
                                strSQLValues &= ",:CustomField7"
                            End If
                            If oCreditMemoLineGroupRet.CustomField8 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", oCreditMemoLineGroupRet.CustomField8))
                                strSQLColumn &= ",CustomField8"
                                strSQLValues &= ",:CustomField8"
                            End If
                            If oCreditMemoLineGroupRet.CustomField9 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", oCreditMemoLineGroupRet.CustomField9))
                                strSQLColumn &= ",CustomField9"
                                strSQLValues &= ",:CustomField9"
                            End If
                            If oCreditMemoLineGroupRet.CustomField10 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", oCreditMemoLineGroupRet.CustomField10))
                                strSQLColumn &= ",CustomField10"
                                strSQLValues &= ",:CustomField10"
                            End If
                            If oCreditMemoLineGroupRet.CustomField11 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", oCreditMemoLineGroupRet.CustomField11))
                                strSQLColumn &= ",CustomField11"
                                strSQLValues &= ",:CustomField11"
                            End If
                            If oCreditMemoLineGroupRet.CustomField12 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", oCreditMemoLineGroupRet.CustomField12))
                                strSQLColumn &= ",CustomField12"
                                strSQLValues &= ",:CustomField12"
                            End If
                            If oCreditMemoLineGroupRet.CustomField13 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", oCreditMemoLineGroupRet.CustomField13))
                                strSQLColumn &= ",CustomField13"
                                strSQLValues &= ",:CustomField13"
                            End If
                            If oCreditMemoLineGroupRet.CustomField14 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", oCreditMemoLineGroupRet.CustomField14))
                                strSQLColumn &= ",CustomField14"
                                strSQLValues &= ",:CustomField14"
                            End If
                            If oCreditMemoLineGroupRet.CustomField15 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", oCreditMemoLineGroupRet.CustomField15))
                                strSQLColumn &= ",CustomField15"
                                strSQLValues &= ",:CustomField15"
                            End If
                            ' Both parent keys are optional on group rows, as on lines. This
                            ' method sets neither; it only copies them from the group object.
                            If oCreditMemoLineGroupRet.PARENT_IDKEY <> "" Then
                                .Parameters.Add(New OracleParameter("PARENT_IDKEY", oCreditMemoLineGroupRet.PARENT_IDKEY))
                                strSQLColumn &= ",PARENT_IDKEY"
                                strSQLValues &= ",:PARENT_IDKEY"
                            End If
                            If oCreditMemoLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", oCreditMemoLineGroupRet.GroupPARENT_IDKEY))
                                strSQLColumn &= ",GroupPARENT_IDKEY"
                                strSQLValues &= ",:GroupPARENT_IDKEY"
                            End If
                            ' SeqNum is the last parameter and placeholder of the group insert
                            ' too, so the two lists end the same way as in the line inserts.
                            .Parameters.Add(New OracleParameter("SeqNum", oCreditMemoLineGroupRet.SeqNum))
                            strSQLColumn &= ",SeqNum"
                            strSQLValues &= ",:SeqNum"
                            ' The group statement is complete after this join. strSQL keeps it
                            ' until the nested loop below overwrites it.
                            strSQL += strSQLColumn.TrimStart(","c) + " ) VALUES ( " + strSQLValues.TrimStart(","c) + " )"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = strSQL
                        End With
                        ' The group row is inserted before its nested lines, and both share one
                        ' Try. A failure in any nested line therefore also abandons the remaining
                        ' groups of this memo.
                        commandOracle.ExecuteNonQuery()
                        ' Disposed before the nested lines start. Each nested line then gets a
                        ' command of its own.
                        commandOracle.Dispose()
                        'INSIDE THIS SubTable is another SubTable
                        DeleteChildRecordFromDB("creditmemolineret", oCreditMemoLineGroupRet.TxnLineID)

                        ' Nested lines go to creditmemolineret, the same table as the memo's
                        ' top-level lines. The delete just above cleared the rows keyed by this
                        ' group's TxnLineID first. This inner loop raises no progress event and
                        ' has no cancel check, so a group's nested lines are all written before
                        ' cancellation can be seen.
                        For Each oCreditMemoLineRet In oCreditMemoLineGroupRet.creditMemoLineRetList
                            ' Both lists are reset for each nested line, since they still hold the
                            ' group's columns or the previous line's.
                            strSQLColumn = ""
                            strSQLValues = ""
                            ' Reset before each nested line, because strSQL still holds the group
                            ' statement; without the reset the new text would be appended to it.
                            strSQL = "INSERT INTO creditmemolineret ( "

                            ' A new command for each nested line. commandOracle now refers to it,
                            ' in place of the disposed group command.
                            commandOracle = New OracleCommand

                            With commandOracle
                                .Parameters.Clear()
                                ' The nested-line insert uses the same field order as the
                                ' top-level line insert. Both write to creditmemolineret, so a
                                ' column added to only one of the two inserts is written only for
                                ' that kind of line.
                                If oCreditMemoLineRet.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", oCreditMemoLineRet.TxnLineID))
                                    strSQLColumn &= "TxnLineID"
                                    strSQLValues &= ":TxnLineID"
                                End If
                                If oCreditMemoLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", oCreditMemoLineRet.ItemRef_ListID))
                                    strSQLColumn &= ",ItemRef_ListID"
                                    strSQLValues &= ",:ItemRef_ListID"
                                End If
                                If oCreditMemoLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", oCreditMemoLineRet.ItemRef_FullName))
                                    strSQLColumn &= ",ItemRef_FullName"
                                    strSQLValues &= ",:ItemRef_FullName"
                                End If
                                If oCreditMemoLineRet.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", oCreditMemoLineRet.Desc))
                                    strSQLColumn &= ",Description"
                                    strSQLValues &= ",:Description"
                                End If
                                ' Nested quantities are parsed like top-level ones: '3' binds 3,
                                ' and '0.5' binds 0.5.
                                If oCreditMemoLineRet.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(oCreditMemoLineRet.Quantity, CultureInfo.InvariantCulture)))
                                    strSQLColumn &= ",Quantity"
                                    strSQLValues &= ",:Quantity"
                                End If
                                If oCreditMemoLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", oCreditMemoLineRet.UnitOfMeasure))
                                    strSQLColumn &= ",UnitOfMeasure"
                                    strSQLValues &= ",:UnitOfMeasure"
                                End If
                                If oCreditMemoLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", oCreditMemoLineRet.OverrideUOMSetRef_ListID))
                                    strSQLColumn &= ",OverrideUOMSetRef_ListID"
                                    strSQLValues &= ",:OverrideUOMSetRef_ListID"
                                End If
                                If oCreditMemoLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", oCreditMemoLineRet.OverrideUOMSetRef_FullName))
                                    strSQLColumn &= ",OverrideUOMSetRef_FullName"
                                    strSQLValues &= ",:OverrideUOMSetRef_FullName"
                                End If
                                If oCreditMemoLineRet.Rate <> "" Then
                                    .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(oCreditMemoLineRet.Rate, CultureInfo.InvariantCulture)))
                                    strSQLColumn &= ",Rate"
                                    strSQLValues &= ",:Rate"
                                End If
                                If oCreditMemoLineRet.RatePercent <> "" Then
                                    .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(oCreditMemoLineRet.RatePercent, CultureInfo.InvariantCulture)))
                                    strSQLColumn &= ",RatePercent"
                                    strSQLValues &= ",:RatePercent"
                                End If
                                If oCreditMemoLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", oCreditMemoLineRet.ClassRef_ListID))
                                    strSQLColumn &= ",ClassRef_ListID"
                                    strSQLValues &= ",:ClassRef_ListID"
                                End If
                                If oCreditMemoLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", oCreditMemoLineRet.ClassRef_FullName))
                                    strSQLColumn &= ",ClassRef_FullName"
                                    strSQLValues &= ",:ClassRef_FullName"
                                End If
                                If oCreditMemoLineRet.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(oCreditMemoLineRet.Amount, CultureInfo.InvariantCulture)))
                                    strSQLColumn &= ",Amount"
                                    strSQLValues &= ",:Amount"
                                End If
                                If oCreditMemoLineRet.TaxAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(oCreditMemoLineRet.TaxAmount, CultureInfo.InvariantCulture)))
                                    strSQLColumn &= ",TaxAmount"
                                    strSQLValues &= ",:TaxAmount"
                                End If
                                If oCreditMemoLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", oCreditMemoLineRet.InvSiteRef_ListID))
                                    strSQLColumn &= ",InvSiteRef_ListID"
                                    strSQLValues &= ",:InvSiteRef_ListID"
                                End If
                                If oCreditMemoLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", oCreditMemoLineRet.InvSiteRef_FullName))
                                    strSQLColumn &= ",InvSiteRef_FullName"
                                    strSQLValues &= ",:InvSiteRef_FullName"
                                End If
                                If oCreditMemoLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", oCreditMemoLineRet.InvSiteLocRef_ListID))
                                    strSQLColumn &= ",InvSiteLocRef_ListID"
                                    strSQLValues &= ",:InvSiteLocRef_ListID"
                                End If
                                If oCreditMemoLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", oCreditMemoLineRet.InvSiteLocRef_FullName))
                                    strSQLColumn &= ",InvSiteLocRef_FullName"
                                    strSQLValues &= ",:InvSiteLocRef_FullName"
                                End If
                                If oCreditMemoLineRet.SerialNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", oCreditMemoLineRet.SerialNumber))
                                    strSQLColumn &= ",SerialNumber"
                                    strSQLValues &= ",:SerialNumber"
                                End If
                                If oCreditMemoLineRet.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", oCreditMemoLineRet.LotNumber))
                                    strSQLColumn &= ",LotNumber"
                                    strSQLValues &= ",:LotNumber"
                                End If
                                If oCreditMemoLineRet.ServiceDate <> "" Then
                                    .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(oCreditMemoLineRet.ServiceDate, CultureInfo.InvariantCulture)))
                                    strSQLColumn &= ",ServiceDate"
                                    strSQLValues &= ",:ServiceDate"
                                End If
                                If oCreditMemoLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oCreditMemoLineRet.SalesTaxCodeRef_ListID))
                                    strSQLColumn &= ",SalesTaxCodeRef_ListID"
                                    strSQLValues &= ",:SalesTaxCodeRef_ListID"
                                End If
                                If oCreditMemoLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oCreditMemoLineRet.SalesTaxCodeRef_FullName))
                                    strSQLColumn &= ",SalesTaxCodeRef_FullName"
                                    strSQLValues &= ",:SalesTaxCodeRef_FullName"
                                End If
                                If oCreditMemoLineRet.IsTaxable <> "" Then
                                    .Parameters.Add(New OracleParameter("IsTaxable", oCreditMemoLineRet.IsTaxable))
                                    strSQLColumn &= ",IsTaxable"
                                    strSQLValues &= ",:IsTaxable"
                                End If
                                If oCreditMemoLineRet.Other1 <> "" Then
                                    .Parameters.Add(New OracleParameter("Other1", oCreditMemoLineRet.Other1))
                                    strSQLColumn &= ",Other1"
                                    strSQLValues &= ",:Other1"
                                End If
                                If oCreditMemoLineRet.Other2 <> "" Then
                                    .Parameters.Add(New OracleParameter("Other2", oCreditMemoLineRet.Other2))
                                    strSQLColumn &= ",Other2"
                                    strSQLValues &= ",:Other2"
                                End If
                                ' The card fields of a nested line use the same names and order as
                                ' on a top-level line.
                                If oCreditMemoLineRet.CCTII_CreditCardNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_CreditCardNumber", oCreditMemoLineRet.CCTII_CreditCardNumber))
                                    strSQLColumn &= ",CCTII_CreditCardNumber"
                                    strSQLValues &= ",:CCTII_CreditCardNumber"
                                End If
                                If oCreditMemoLineRet.CCTII_ExpirationMonth <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_ExpirationMonth", oCreditMemoLineRet.CCTII_ExpirationMonth))
                                    strSQLColumn &= ",CCTII_ExpirationMonth"
                                    strSQLValues &= ",:CCTII_ExpirationMonth"
                                End If
                                If oCreditMemoLineRet.CCTII_ExpirationYear <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_ExpirationYear", oCreditMemoLineRet.CCTII_ExpirationYear))
                                    strSQLColumn &= ",CCTII_ExpirationYear"
                                    strSQLValues &= ",:CCTII_ExpirationYear"
                                End If
                                If oCreditMemoLineRet.CCTII_NameOnCard <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_NameOnCard", oCreditMemoLineRet.CCTII_NameOnCard))
                                    strSQLColumn &= ",CCTII_NameOnCard"
                                    strSQLValues &= ",:CCTII_NameOnCard"
                                End If
                                If oCreditMemoLineRet.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_CreditCardAddress", oCreditMemoLineRet.CCTII_CreditCardAddress))
                                    strSQLColumn &= ",CCTII_CreditCardAddress"
                                    strSQLValues &= ",:CCTII_CreditCardAddress"
                                End If
                                If oCreditMemoLineRet.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_CreditCardPostalCode", oCreditMemoLineRet.CCTII_CreditCardPostalCode))
                                    strSQLColumn &= ",CCTII_CreditCardPostalCode"
                                    strSQLValues &= ",:CCTII_CreditCardPostalCode"
                                End If
                                If oCreditMemoLineRet.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_CommercialCardCode", oCreditMemoLineRet.CCTII_CommercialCardCode))
                                    strSQLColumn &= ",CCTII_CommercialCardCode"
                                    strSQLValues &= ",:CCTII_CommercialCardCode"
                                End If
                                If oCreditMemoLineRet.CCTII_TransactionMode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_TransactionMode", oCreditMemoLineRet.CCTII_TransactionMode))
                                    strSQLColumn &= ",CCTII_TransactionMode"
                                    strSQLValues &= ",:CCTII_TransactionMode"
                                End If
                                If oCreditMemoLineRet.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_CreditCardTxnType", oCreditMemoLineRet.CCTII_CreditCardTxnType))
                                    strSQLColumn &= ",CCTII_CreditCardTxnType"
                                    strSQLValues &= ",:CCTII_CreditCardTxnType"
                                End If
                                If oCreditMemoLineRet.CCTRI_ResultCode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_ResultCode", oCreditMemoLineRet.CCTRI_ResultCode))
                                    strSQLColumn &= ",CCTRI_ResultCode"
                                    strSQLValues &= ",:CCTRI_ResultCode"
                                End If
                                If oCreditMemoLineRet.CCTRI_ResultMessage <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_ResultMessage", oCreditMemoLineRet.CCTRI_ResultMessage))
                                    strSQLColumn &= ",CCTRI_ResultMessage"
                                    strSQLValues &= ",:CCTRI_ResultMessage"
                                End If
                                If oCreditMemoLineRet.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_CreditCardTransID", oCreditMemoLineRet.CCTRI_CreditCardTransID))
                                    strSQLColumn &= ",CCTRI_CreditCardTransID"
                                    strSQLValues &= ",:CCTRI_CreditCardTransID"
                                End If
                                If oCreditMemoLineRet.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_MerchantAccountNumber", oCreditMemoLineRet.CCTRI_MerchantAccountNumber))
                                    strSQLColumn &= ",CCTRI_MerchantAccountNumber"
                                    strSQLValues &= ",:CCTRI_MerchantAccountNumber"
                                End If
                                If oCreditMemoLineRet.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_AuthorizationCode", oCreditMemoLineRet.CCTRI_AuthorizationCode))
                                    strSQLColumn &= ",CCTRI_AuthorizationCode"
                                    strSQLValues &= ",:CCTRI_AuthorizationCode"
                                End If
                                If oCreditMemoLineRet.CCTRI_AVSStreet <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_AVSStreet", oCreditMemoLineRet.CCTRI_AVSStreet))
                                    strSQLColumn &= ",CCTRI_AVSStreet"
                                    strSQLValues &= ",:CCTRI_AVSStreet"
                                End If
                                If oCreditMemoLineRet.CCTRI_AVSZip <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_AVSZip", oCreditMemoLineRet.CCTRI_AVSZip))
                                    strSQLColumn &= ",CCTRI_AVSZip"
                                    strSQLValues &= ",:CCTRI_AVSZip"
                                End If
                                If oCreditMemoLineRet.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_CardSecurityCodeMatch", oCreditMemoLineRet.CCTRI_CardSecurityCodeMatch))
                                    strSQLColumn &= ",CCTRI_CardSecurityCodeMatch"
                                    strSQLValues &= ",:CCTRI_CardSecurityCodeMatch"
                                End If
                                If oCreditMemoLineRet.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_ReconBatchID", oCreditMemoLineRet.CCTRI_ReconBatchID))
                                    strSQLColumn &= ",CCTRI_ReconBatchID"
                                    strSQLValues &= ",:CCTRI_ReconBatchID"
                                End If
                                If oCreditMemoLineRet.CCTRI_PaymentGroupingCode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_PaymentGroupingCode", oCreditMemoLineRet.CCTRI_PaymentGroupingCode))
                                    strSQLColumn &= ",CCTRI_PaymentGroupingCode"
                                    strSQLValues &= ",:CCTRI_PaymentGroupingCode"
                                End If
                                If oCreditMemoLineRet.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_PaymentStatus", oCreditMemoLineRet.CCTRI_PaymentStatus))
                                    strSQLColumn &= ",CCTRI_PaymentStatus"
                                    strSQLValues &= ",:CCTRI_PaymentStatus"
                                End If
                                If oCreditMemoLineRet.CCTRI_TxnAuthorizationTime <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oCreditMemoLineRet.CCTRI_TxnAuthorizationTime, CultureInfo.InvariantCulture)))
                                    strSQLColumn &= ",CCTRI_TxnAuthorizationTime"
                                    strSQLValues &= ",:CCTRI_TxnAuthorizationTime"
                                End If
                                If oCreditMemoLineRet.CCTRI_TxnAuthorizationStamp <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationStamp", oCreditMemoLineRet.CCTRI_TxnAuthorizationStamp))
                                    strSQLColumn &= ",CCTRI_TxnAuthorizationStamp"
                                    strSQLValues &= ",:CCTRI_TxnAuthorizationStamp"
                                End If
                                If oCreditMemoLineRet.CCTRI_ClientTransID <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_ClientTransID", oCreditMemoLineRet.CCTRI_ClientTransID))
                                    strSQLColumn &= ",CCTRI_ClientTransID"
                                    strSQLValues &= ",:CCTRI_ClientTransID"
                                End If
                                ' Nested-line custom fields are independent of the group's custom
                                ' fields, so a group and its lines may hold different values.
                                If oCreditMemoLineRet.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", oCreditMemoLineRet.CustomField1))
                                    strSQLColumn &= ",CustomField1"
                                    strSQLValues &= ",:CustomField1"
                                End If
                                If oCreditMemoLineRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", oCreditMemoLineRet.CustomField2))
                                    strSQLColumn &= ",CustomField2"
                                    strSQLValues &= ",:CustomField2"
                                End If
                                If oCreditMemoLineRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", oCreditMemoLineRet.CustomField3))
                                    strSQLColumn &= ",CustomField3"
                                    strSQLValues &= ",:CustomField3"
                                End If
                                If oCreditMemoLineRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", oCreditMemoLineRet.CustomField4))
                                    strSQLColumn &= ",CustomField4"
                                    strSQLValues &= ",:CustomField4"
                                End If
                                If oCreditMemoLineRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", oCreditMemoLineRet.CustomField5))
                                    strSQLColumn &= ",CustomField5"
                                    strSQLValues &= ",:CustomField5"
                                End If
                                If oCreditMemoLineRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", oCreditMemoLineRet.CustomField6))
                                    strSQLColumn &= ",CustomField6"
                                    strSQLValues &= ",:CustomField6"
                                End If
                                If oCreditMemoLineRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", oCreditMemoLineRet.CustomField7))
                                    strSQLColumn &= ",CustomField7"
                                    strSQLValues &= ",:CustomField7"
                                End If
                                If oCreditMemoLineRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", oCreditMemoLineRet.CustomField8))
                                    strSQLColumn &= ",CustomField8"
                                    strSQLValues &= ",:CustomField8"
                                End If
                                If oCreditMemoLineRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", oCreditMemoLineRet.CustomField9))
                                    strSQLColumn &= ",CustomField9"
                                    strSQLValues &= ",:CustomField9"
                                End If
                                If oCreditMemoLineRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", oCreditMemoLineRet.CustomField10))
                                    strSQLColumn &= ",CustomField10"
                                    strSQLValues &= ",:CustomField10"
                                End If
                                If oCreditMemoLineRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", oCreditMemoLineRet.CustomField11))
                                    strSQLColumn &= ",CustomField11"
                                    strSQLValues &= ",:CustomField11"
                                End If
                                If oCreditMemoLineRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", oCreditMemoLineRet.CustomField12))
                                    strSQLColumn &= ",CustomField12"
                                    strSQLValues &= ",:CustomField12"
                                End If
                                If oCreditMemoLineRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", oCreditMemoLineRet.CustomField13))
                                    strSQLColumn &= ",CustomField13"
                                    strSQLValues &= ",:CustomField13"
                                End If
                                If oCreditMemoLineRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", oCreditMemoLineRet.CustomField14))
                                    strSQLColumn &= ",CustomField14"
                                    strSQLValues &= ",:CustomField14"
                                End If
                                If oCreditMemoLineRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", oCreditMemoLineRet.CustomField15))
                                    strSQLColumn &= ",CustomField15"
                                    strSQLValues &= ",:CustomField15"
                                End If
                                ' PARENT_IDKEY and GroupPARENT_IDKEY are copied from the nested
                                ' line as given. The group's TxnLineID is not written into them
                                ' here.
                                If oCreditMemoLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", oCreditMemoLineRet.PARENT_IDKEY))
                                    strSQLColumn &= ",PARENT_IDKEY"
                                    strSQLValues &= ",:PARENT_IDKEY"
                                End If
                                If oCreditMemoLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", oCreditMemoLineRet.GroupPARENT_IDKEY))
                                    strSQLColumn &= ",GroupPARENT_IDKEY"
                                    strSQLValues &= ",:GroupPARENT_IDKEY"
                                End If
                                ' SeqNum is again the last parameter and the last placeholder,
                                ' keeping the positional order intact.
                                .Parameters.Add(New OracleParameter("SeqNum", oCreditMemoLineRet.SeqNum))
                                strSQLColumn &= ",SeqNum"
                                strSQLValues &= ",:SeqNum"
                                ' The same join as every other insert. For a nested line with
                                ' TxnLineID, Amount and SeqNum, the text becomes 'INSERT INTO
                                ' creditmemolineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' :TxnLineID,:Amount,:SeqNum )'.
                                strSQL += strSQLColumn.TrimStart(","c) + " ) VALUES ( " + strSQLValues.TrimStart(","c) + " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With
                            ' Nested rows inserted before a failing one stay in the table, because
                            ' nothing removes them when the Catch runs.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                        'END INSIDE THIS SubTable is another SubTable
                    Next
                Catch ex As Exception
                    ' The command disposed here is the one built last, which may belong to a
                    ' nested line or to the group itself.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    ' strSQL holds the last statement built, which may be a nested line's INSERT
                    ' rather than the group's.
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oCreditMemo.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                    ' The error record carries TableNameQB in every pass. Linked, line and group
                    ' failures are told apart only through the logged SQL text.
                    NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                End Try
            Else
                ' The last step for a memo with no groups: its stored group rows are cleared using
                ' the memo's TxnID. Nested lines under those groups are keyed by the groups'
                ' TxnLineIDs, which this memo no longer lists, so no call here uses those keys.
                DeleteChildRecordFromDB("creditmemolinegroupret", oCreditMemo.TxnID)
            End If
        Next
    End Sub


#End Region

End Class
