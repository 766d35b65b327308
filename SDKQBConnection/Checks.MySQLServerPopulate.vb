Imports MySql.Data.MySqlClient

Partial Public Class Checks

    ''' <summary>
    ''' Writes each check in _checkList to the `check` table, updating rows whose TxnID is already
    ''' stored and inserting the rest. When gSupportSubTablesPopulate is set, it then replaces each
    ''' check's linked transaction, expense line, item line and item group line rows in four
    ''' separate passes. A failure on one check or one child row is logged and recorded through
    ''' NewError, and the loop moves on. Cancellation ends the whole method at once, including any
    ''' child passes not yet begun.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _checkList As List(Of Check))
        ' Holds only the existence query text. It is rebuilt for each check that runs the count
        ' query, and nothing later in the method reads it once that command has been built.
        Dim sqlQuery As String = ""
        ' One builder is reused for every statement the method sends: the check update or insert,
        ' then each child insert in the later passes. Each path sets it afresh before appending.
        ' The Catch blocks log whatever it holds when the exception happens, which may be the
        ' statement for the current row or one left over from an earlier one.
        Dim sqlQuery_insert As String = ""
        ' Collects the comma-separated column names of an INSERT. Every insert path clears it
        ' before building, in the check loop and in each child pass, because each statement
        ' appends to it from the start.
        Dim sqlQuery_column As String = ""
        ' Collects the parameter placeholders for the VALUES list, in step with sqlQuery_column.
        ' Each field block appends to both strings together, so the nth column always lines up
        ' with the nth placeholder.
        Dim sqlQuery_value As String = ""
        ' Declared as Object because ExecuteScalar returns an Object, so the comparison with 0
        ' below is resolved at run time. It is set once here, outside the loop, and keeps whatever
        ' the last count query returned, or 0 if none ran.
        Dim iRecordCount As Object = 0
        ' An empty list skips this loop and leaves the four child passes with nothing to walk,
        ' since they iterate the same list. In that case no status, progress or cancel event is
        ' raised and no counter changes.
        For Each objCheck In _checkList
            ' Everything for one check sits inside this Try, from the progress events to the row
            ' counters. A throw anywhere in it, including one raised by an event handler, lands in
            ' the Catch for this check only, and the loop carries on with the next check.
            Try
                ' The status text is raised again for every check rather than once for the batch,
                ' so a listener receives it once for each check that reaches this line.
                RaiseEvent StatusEvent("Sending to database: Check")
                ' The counter is raised before the cancel test. A cancelled run therefore reports
                ' the check it stopped on as sent, although nothing was written for it.
                gRecordSent = gRecordSent + 1
                ' The counter carries on from whatever value gRecordSent already held. Starting
                ' from 0 with 40 checks, the third check reports 3 of 40.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Cancellation is tested once per check, before any SQL runs for it. Exit Sub also
                ' skips every child-table pass, so the checks written so far do not get their
                ' child rows replaced in this run.
                If gCancel = True Then
                    ' CancelEvent is raised before returning, so the listener learns of the stop
                    ' even though no exception is thrown. gRowsAdded and gRowsUpdated keep the
                    ' values reached by the checks handled before this one.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The existence query runs only when one of these three flags holds. Otherwise
                ' iRecordCount is never refreshed and stays at its initial 0, so every check takes
                ' the insert path.
                If gSupportUserDataField = True Or (gAppendData = "") Or mRefreshing Then
                    ' `check` is quoted with backticks because CHECK is a reserved word in MySQL,
                    ' and the statement would not parse without them. TxnID is the key that
                    ' decides between update and insert.
                    sqlQuery = "SELECT COUNT(*) FROM `check` WHERE TxnID = @TxnID"
                    ' Every statement in this method gets a newly created command assigned to
                    ' commandMySQL. None of them reuses an earlier one.
                    commandMySQL = New MySqlCommand(sqlQuery, oConnMySQL)
                    ' The TxnID is bound as a parameter rather than spliced into the text, so
                    ' quotes or other special characters in it are sent as data and cannot change
                    ' the statement.
                    commandMySQL.Parameters.AddWithValue("@TxnID", objCheck.TxnID)
                    ' COUNT(*) comes back as a 64-bit integer boxed in Object. Any value above 0
                    ' sends the check to the update path, and because the update matches on TxnID,
                    ' a TxnID stored twice has both rows updated.
                    iRecordCount = commandMySQL.ExecuteScalar()
                    ' The count command is disposed straight after its single use. The update or
                    ' insert that follows builds a new command, so no parameter from this query
                    ' carries into it.
                    commandMySQL.Dispose()
                End If

                'Update Query
                If iRecordCount > 0 Then
                    ' The SET list holds only the source fields that are non-empty. A field that
                    ' is empty in the source is left out, so the stored column keeps its earlier
                    ' value and is not cleared.
                    sqlQuery_insert = "UPDATE `check` Set "
                    ' Created with no text or connection. Both are set at the end of the With
                    ' block, once the SET list is complete. Parameters are added as each field is
                    ' tested, so the parameter collection and the SET clauses are built together
                    ' in one walk over the fields.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET clause written without a leading comma, and
                        ' every later clause begins with one. This block therefore has to stay
                        ' first in the list.
                        If objCheck.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws FormatException, and the Catch below logs it; no column
                            ' of this check is written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(objCheck.TimeCreated))
                            ' With TimeCreated present, the text becomes "UPDATE `check` Set
                            ' TimeCreated=@TimeCreated", and every later field appends
                            ' ",Name=@Name". When TimeCreated is empty, the next field's leading
                            ' comma is removed by the Replace that runs after the WHERE clause is
                            ' added.
                            sqlQuery_insert = sqlQuery_insert & "TimeCreated=@TimeCreated"
                        End If
                        If objCheck.TimeModified <> "" Then
                            ' TimeModified is parsed like TimeCreated, with the current culture,
                            ' so an ambiguous text can give different values on machines with
                            ' different date settings. A value that does not parse throws before
                            ' any SQL runs for this check.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(objCheck.TimeModified))
                            sqlQuery_insert = sqlQuery_insert & ",TimeModified=@TimeModified"
                        End If
                        If objCheck.EditSequence <> "" Then
                            ' EditSequence is passed as the text received. No parsing is
                            ' attempted, so any non-empty value is accepted by this code.
                            .Parameters.AddWithValue("@EditSequence", objCheck.EditSequence)
                            sqlQuery_insert = sqlQuery_insert & ",EditSequence=@EditSequence"
                        End If

                        If objCheck.TxnNumber <> "" Then
                            ' Integer.Parse accepts only whole numbers within the Int32 range.
                            ' "2147483648" overflows and "12.0" is rejected, and either one skips
                            ' this check through the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(objCheck.TxnNumber))
                            sqlQuery_insert = sqlQuery_insert & ",TxnNumber=@TxnNumber"
                        End If
                        If objCheck.AccountRef_ListID <> "" Then
                            ' The account is written as two columns, its ListID and its FullName,
                            ' each tested separately. A check that carries only one of them
                            ' updates only that column, and the other column keeps its stored
                            ' value.
                            .Parameters.AddWithValue("@AccountRef_ListID", objCheck.AccountRef_ListID)
                            sqlQuery_insert = sqlQuery_insert & ",AccountRef_ListID=@AccountRef_ListID"
                        End If
                        If objCheck.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", objCheck.AccountRef_FullName)
                            sqlQuery_insert = sqlQuery_insert & ",AccountRef_FullName=@AccountRef_FullName"
                        End If

                        ' The payee follows the same ListID/FullName pattern as the account. Each
                        ' half is updated only when the source text for it is non-empty.
                        If objCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", objCheck.PayeeEntityRef_ListID)
                            sqlQuery_insert = sqlQuery_insert & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If
                        If objCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", objCheck.PayeeEntityRef_FullName)
                            sqlQuery_insert = sqlQuery_insert & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If

                        ' RefNumber is passed as the string received, with no numeric parsing, so
                        ' "00123" is sent as "00123" rather than as the number 123.
                        If objCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", objCheck.RefNumber)
                            sqlQuery_insert = sqlQuery_insert & ",RefNumber=@RefNumber"
                        End If
                        If objCheck.TxnDate <> "" Then
                            ' TxnDate goes through Convert.ToDateTime with the current culture,
                            ' like the two timestamps, while the money fields below use the
                            ' invariant culture. Date text in day-first or month-first order is
                            ' therefore read according to the settings of the machine running this
                            ' code.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(objCheck.TxnDate))
                            sqlQuery_insert = sqlQuery_insert & ",TxnDate=@TxnDate"
                        End If
                        If objCheck.Amount <> "" Then
                            ' Converting to Decimal before AddWithValue makes the connector send a
                            ' numeric value rather than text. The invariant culture reads "." as the
                            ' decimal separator, so "1234.50" reads as 1234.50 on any machine.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(objCheck.Amount, System.Globalization.CultureInfo.InvariantCulture))
                            sqlQuery_insert = sqlQuery_insert & ",Amount=@Amount"
                        End If
                        If objCheck.CurrencyRef_ListID <> "" Then
                            ' Currency is another ListID/FullName pair. Each half is copied from
                            ' the source as it stands and written only when non-empty.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", objCheck.CurrencyRef_ListID)
                            sqlQuery_insert = sqlQuery_insert & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If objCheck.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", objCheck.CurrencyRef_FullName)
                            sqlQuery_insert = sqlQuery_insert & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If objCheck.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed with the invariant culture, like Amount.
                            ' Under that culture the comma is a group separator, so "1.25" gives
                            ' 1.25 while "1,25" gives 125 rather than throwing.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(objCheck.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
                            sqlQuery_insert = sqlQuery_insert & ",ExchangeRate=@ExchangeRate"
                        End If

                        If objCheck.AmountInHomeCurrency <> "" Then
                            ' AmountInHomeCurrency is converted independently of Amount and
                            ' ExchangeRate. The code never derives one of the three from the
                            ' others, so each is stored exactly as parsed from its own text.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(objCheck.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
                            sqlQuery_insert = sqlQuery_insert & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        If objCheck.Memo <> "" Then
                            ' The memo goes through a parameter, so an apostrophe inside it is
                            ' sent as data and cannot end an SQL string literal.
                            .Parameters.AddWithValue("@Memo", objCheck.Memo)
                            sqlQuery_insert = sqlQuery_insert & ",Memo=@Memo"
                        End If

                        ' The ten address fields use the same pattern as each other. With Addr1
                        ' and City present and Addr2 empty, only ",Address_Addr1=@Address_Addr1"
                        ' and ",Address_City=@Address_City" are appended, and the stored
                        ' Address_Addr2 stays as it was.
                        If objCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", objCheck.Address_Addr1)
                            sqlQuery_insert = sqlQuery_insert & ",Address_Addr1=@Address_Addr1"
                        End If
                        If objCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", objCheck.Address_Addr2)
                            sqlQuery_insert = sqlQuery_insert & ",Address_Addr2=@Address_Addr2"
                        End If
                        If objCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", objCheck.Address_Addr3)
                            sqlQuery_insert = sqlQuery_insert & ",Address_Addr3=@Address_Addr3"
                        End If
                        If objCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", objCheck.Address_Addr4)
                            sqlQuery_insert = sqlQuery_insert & ",Address_Addr4=@Address_Addr4"
                        End If
                        If objCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", objCheck.Address_Addr5)
                            sqlQuery_insert = sqlQuery_insert & ",Address_Addr5=@Address_Addr5"
                        End If
                        If objCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", objCheck.Address_City)
                            sqlQuery_insert = sqlQuery_insert & ",Address_City=@Address_City"
                        End If
                        If objCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", objCheck.Address_State)
                            sqlQuery_insert = sqlQuery_insert & ",Address_State=@Address_State"
                        End If
                        If objCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", objCheck.Address_PostalCode)
                            sqlQuery_insert = sqlQuery_insert & ",Address_PostalCode=@Address_PostalCode"
                        End If
                        If objCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", objCheck.Address_Country)
                            sqlQuery_insert = sqlQuery_insert & ",Address_Country=@Address_Country"
                        End If
                        If objCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", objCheck.Address_Note)
                            sqlQuery_insert = sqlQuery_insert & ",Address_Note=@Address_Note"
                        End If
                        If objCheck.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean on text accepts only "True" or "False", in any
                            ' letter case. Values such as "1" or "yes" throw, and the check is
                            ' skipped through the Catch.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(objCheck.IsToBePrinted))
                            sqlQuery_insert = sqlQuery_insert & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If objCheck.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded follows the same Convert.ToBoolean rule as
                            ' IsToBePrinted, so any text other than True or False, in any letter
                            ' case, fails the whole check.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(objCheck.IsTaxIncluded))
                            sqlQuery_insert = sqlQuery_insert & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If objCheck.SalesTaxCodeRef_ListID <> "" Then
                            ' The sales tax code is stored as its ListID/FullName pair, and each
                            ' half is written only when present.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", objCheck.SalesTaxCodeRef_ListID)
                            sqlQuery_insert = sqlQuery_insert & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If objCheck.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", objCheck.SalesTaxCodeRef_FullName)
                            sqlQuery_insert = sqlQuery_insert & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If objCheck.ExternalGUID <> "" Then
                            ' ExternalGUID is sent as text with no GUID parsing. This code accepts
                            ' a value in any format and leaves it to the database to store or
                            ' reject.
                            .Parameters.AddWithValue("@ExternalGUID", objCheck.ExternalGUID)
                            sqlQuery_insert = sqlQuery_insert & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is set to an empty string on every update, whatever the row held
                        ' and whatever the source sends. The insert path never names this column,
                        ' so new rows get the table's default for it.
                        .Parameters.AddWithValue("@LSData", "")
                        sqlQuery_insert = sqlQuery_insert & ",LSData=@LSData"
                        If objCheck.UserData <> "" Then
                            ' UserData is written whenever it is non-empty, whatever
                            ' gSupportUserDataField holds. That flag only takes part in deciding
                            ' whether the existence query runs.
                            .Parameters.AddWithValue("@UserData", objCheck.UserData)
                            sqlQuery_insert = sqlQuery_insert & ",UserData=@UserData"
                        End If

                        ' The row to change is matched on the same TxnID the count query looked
                        ' up.
                        .Parameters.AddWithValue("@TxnID", If(objCheck.TxnID, ""))
                        ' The spaces around WHERE keep it apart from the last SET clause. Every
                        ' SET clause must be appended before this point, because anything appended
                        ' afterwards would land after the WHERE condition.
                        sqlQuery_insert = sqlQuery_insert & " WHERE TxnID=@TxnID "
                        ' This handles the one case where the SET list starts with a comma, which
                        ' is when TimeCreated is empty. For example "UPDATE `check` Set
                        ' ,TimeModified=@TimeModified,LSData=@LSData WHERE TxnID=@TxnID " becomes
                        ' "UPDATE `check` Set TimeModified=@TimeModified,LSData=@LSData WHERE
                        ' TxnID=@TxnID ". Because LSData is always appended, the SET list is never
                        ' empty, even when every source field is blank.
                        sqlQuery_insert = sqlQuery_insert.Replace("UPDATE `check` Set ,", "UPDATE `check` Set ")

                        ' The connection is attached only after the text and parameters are
                        ' complete. oConnMySQL is used as it stands; this method never opens or
                        ' closes it.
                        .Connection = oConnMySQL
                        ' CommandType.Text sends CommandText as an SQL statement rather than a
                        ' procedure name, and the @-markers in it are filled from the Parameters
                        ' collection built above.
                        .CommandType = CommandType.Text
                        .CommandText = sqlQuery_insert
                    End With
                    ' An update that matches no row still returns normally. gRowsUpdated therefore
                    ' counts executed statements, not changed rows.
                    commandMySQL.ExecuteNonQuery()
                    ' Disposed right after execution. If ExecuteNonQuery throws, control never
                    ' reaches this line, and the Catch disposes the command instead.
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'Add Query
                    sqlQuery_column = ""
                    sqlQuery_value = ""
                    ' Built as "INSERT INTO `check` ( columns ) VALUES ( parameters )" from the
                    ' non-empty fields only. Columns left out take the table defaults.
                    sqlQuery_insert = "INSERT INTO `check` ( "
                    ' A new command for the insert, filled in the same With-block pattern as the
                    ' update: parameters are added field by field, and the connection and text are
                    ' set last.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' TxnID is the only column appended without a leading comma. It must
                        ' remain the first entry in both the column list and the value list.
                        If objCheck.TxnID <> "" Then
                            ' In the update, TxnID appears only in the WHERE clause. Here it is
                            ' written as an ordinary column, which gives the new row the key that
                            ' later count queries and updates match on.
                            .Parameters.AddWithValue("@TxnID", objCheck.TxnID)
                            sqlQuery_column = sqlQuery_column & "TxnID"
                            sqlQuery_value = sqlQuery_value & "@TxnID"
                        End If
                        If objCheck.TimeCreated <> "" Then
                            ' The same conversions as in the update path apply to every field
                            ' here. A value that fails to parse on update fails the same way on
                            ' insert, and the check is skipped either way.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(objCheck.TimeCreated))
                            sqlQuery_column = sqlQuery_column & ",TimeCreated"
                            sqlQuery_value = sqlQuery_value & ",@TimeCreated"
                        End If
                        If objCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(objCheck.TimeModified))
                            sqlQuery_column = sqlQuery_column & ",TimeModified"
                            sqlQuery_value = sqlQuery_value & ",@TimeModified"
                        End If
                        If objCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", objCheck.EditSequence)
                            sqlQuery_column = sqlQuery_column & ",EditSequence"
                            sqlQuery_value = sqlQuery_value & ",@EditSequence"
                        End If

                        If objCheck.TxnNumber <> "" Then
                            ' Integer.Parse uses the current culture and allows surrounding spaces
                            ' and a leading sign: " 42 " gives 42 and "-7" gives -7, but "1,000"
                            ' throws and the check is not inserted.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(objCheck.TxnNumber))
                            sqlQuery_column = sqlQuery_column & ",TxnNumber"
                            sqlQuery_value = sqlQuery_value & ",@TxnNumber"
                        End If
                        If objCheck.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", objCheck.AccountRef_ListID)
                            sqlQuery_column = sqlQuery_column & ",AccountRef_ListID"
                            sqlQuery_value = sqlQuery_value & ",@AccountRef_ListID"
                        End If
                        If objCheck.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", objCheck.AccountRef_FullName)
                            sqlQuery_column = sqlQuery_column & ",AccountRef_FullName"
                            sqlQuery_value = sqlQuery_value & ",@AccountRef_FullName"
                        End If

                        If objCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", objCheck.PayeeEntityRef_ListID)
                            sqlQuery_column = sqlQuery_column & ",PayeeEntityRef_ListID"
                            sqlQuery_value = sqlQuery_value & ",@PayeeEntityRef_ListID"
                        End If
                        If objCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", objCheck.PayeeEntityRef_FullName)
                            sqlQuery_column = sqlQuery_column & ",PayeeEntityRef_FullName"
                            sqlQuery_value = sqlQuery_value & ",@PayeeEntityRef_FullName"
                        End If

                        If objCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", objCheck.RefNumber)
                            sqlQuery_column = sqlQuery_column & ",RefNumber"
                            sqlQuery_value = sqlQuery_value & ",@RefNumber"
                        End If
                        If objCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(objCheck.TxnDate))
                            sqlQuery_column = sqlQuery_column & ",TxnDate"
                            sqlQuery_value = sqlQuery_value & ",@TxnDate"
                        End If
                        If objCheck.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(objCheck.Amount, System.Globalization.CultureInfo.InvariantCulture))
                            sqlQuery_column = sqlQuery_column & ",Amount"
                            sqlQuery_value = sqlQuery_value & ",@Amount"
                        End If
                        If objCheck.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", objCheck.CurrencyRef_ListID)
                            sqlQuery_column = sqlQuery_column & ",CurrencyRef_ListID"
                            sqlQuery_value = sqlQuery_value & ",@CurrencyRef_ListID"
                        End If
                        If objCheck.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", objCheck.CurrencyRef_FullName)
                            sqlQuery_column = sqlQuery_column & ",CurrencyRef_FullName"
                            sqlQuery_value = sqlQuery_value & ",@CurrencyRef_FullName"
                        End If
                        If objCheck.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(objCheck.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
                            sqlQuery_column = sqlQuery_column & ",ExchangeRate"
                            sqlQuery_value = sqlQuery_value & ",@ExchangeRate"
                        End If

                        If objCheck.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(objCheck.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
                            sqlQuery_column = sqlQuery_column & ",AmountInHomeCurrency"
                            sqlQuery_value = sqlQuery_value & ",@AmountInHomeCurrency"
                        End If

                        If objCheck.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", objCheck.Memo)
                            sqlQuery_column = sqlQuery_column & ",Memo"
                            sqlQuery_value = sqlQuery_value & ",@Memo"
                        End If

                        ' With only Addr1 and City present, the column list gains
                        ' ",Address_Addr1,Address_City" and the value list gains
                        ' ",@Address_Addr1,@Address_City", in the same relative order.
                        If objCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", objCheck.Address_Addr1)
                            sqlQuery_column = sqlQuery_column & ",Address_Addr1"
                            sqlQuery_value = sqlQuery_value & ",@Address_Addr1"
                        End If
                        If objCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", objCheck.Address_Addr2)
                            sqlQuery_column = sqlQuery_column & ",Address_Addr2"
                            sqlQuery_value = sqlQuery_value & ",@Address_Addr2"
                        End If
                        If objCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", objCheck.Address_Addr3)
                            sqlQuery_column = sqlQuery_column & ",Address_Addr3"
                            sqlQuery_value = sqlQuery_value & ",@Address_Addr3"
                        End If
                        If objCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", objCheck.Address_Addr4)
                            sqlQuery_column = sqlQuery_column & ",Address_Addr4"
                            sqlQuery_value = sqlQuery_value & ",@Address_Addr4"
                        End If
                        If objCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", objCheck.Address_Addr5)
                            sqlQuery_column = sqlQuery_column & ",Address_Addr5"
                            sqlQuery_value = sqlQuery_value & ",@Address_Addr5"
                        End If
                        If objCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", objCheck.Address_City)
                            sqlQuery_column = sqlQuery_column & ",Address_City"
                            sqlQuery_value = sqlQuery_value & ",@Address_City"
                        End If
                        If objCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", objCheck.Address_State)
                            sqlQuery_column = sqlQuery_column & ",Address_State"
                            sqlQuery_value = sqlQuery_value & ",@Address_State"
                        End If
                        If objCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", objCheck.Address_PostalCode)
                            sqlQuery_column = sqlQuery_column & ",Address_PostalCode"
                            sqlQuery_value = sqlQuery_value & ",@Address_PostalCode"
                        End If
                        If objCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", objCheck.Address_Country)
                            sqlQuery_column = sqlQuery_column & ",Address_Country"
                            sqlQuery_value = sqlQuery_value & ",@Address_Country"
                        End If
                        If objCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", objCheck.Address_Note)
                            sqlQuery_column = sqlQuery_column & ",Address_Note"
                            sqlQuery_value = sqlQuery_value & ",@Address_Note"
                        End If
                        If objCheck.IsToBePrinted <> "" Then
                            ' The same True/False rule as in the update applies. A check that
                            ' fails it is neither inserted nor counted in gRowsAdded.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(objCheck.IsToBePrinted))
                            sqlQuery_column = sqlQuery_column & ",IsToBePrinted"
                            sqlQuery_value = sqlQuery_value & ",@IsToBePrinted"
                        End If

                        If objCheck.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(objCheck.IsTaxIncluded))
                            sqlQuery_column = sqlQuery_column & ",IsTaxIncluded"
                            sqlQuery_value = sqlQuery_value & ",@IsTaxIncluded"
                        End If
                        If objCheck.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", objCheck.SalesTaxCodeRef_ListID)
                            sqlQuery_column = sqlQuery_column & ",SalesTaxCodeRef_ListID"
                            sqlQuery_value = sqlQuery_value & ",@SalesTaxCodeRef_ListID"
                        End If
                        If objCheck.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", objCheck.SalesTaxCodeRef_FullName)
                            sqlQuery_column = sqlQuery_column & ",SalesTaxCodeRef_FullName"
                            sqlQuery_value = sqlQuery_value & ",@SalesTaxCodeRef_FullName"
                        End If
                        If objCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", objCheck.ExternalGUID)
                            sqlQuery_column = sqlQuery_column & ",ExternalGUID"
                            sqlQuery_value = sqlQuery_value & ",@ExternalGUID"
                        End If

                        If objCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", objCheck.UserData)
                            sqlQuery_column = sqlQuery_column & ",UserData"
                            sqlQuery_value = sqlQuery_value & ",@UserData"
                        End If

                        ' With only TxnID and Amount present, the result is "INSERT INTO `check` (
                        ' TxnID,Amount ) VALUES ( @TxnID,@Amount )". The server pairs columns with
                        ' values by position, so both lists must be appended in the same order.
                        sqlQuery_insert = sqlQuery_insert & sqlQuery_column & " ) VALUES ( " & sqlQuery_value & " )"
                        ' The connection is attached last, as in the update path, after the column
                        ' and value lists have been closed into the full INSERT text.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlQuery_insert
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Reached only after ExecuteNonQuery has returned. A failure jumps to the
                    ' Catch before the count is raised.
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' commandMySQL is not declared in this method. It may still refer to the count
                ' command, the update or the insert, whichever was assigned last. Disposing it
                ' here covers a command whose execution threw before its own Dispose line ran.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The log line carries the statement text with parameter names, not their values.
                ' If a conversion threw while the statement was being built, this is the partly
                ' built statement. If the count query threw, it is still the statement built for
                ' the previous check, or empty for the first check.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & objCheck.TxnID & ". " & sqlQuery_insert & " " & ex.Message, gMyName, False)
                ' The error is filed under TableNameQB with the check's TxnID, and processing
                ' continues with the next check.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, objCheck.TxnID, Nothing)
            End Try
        Next

        ' Child rows are written only after every check has been attempted. They are written even
        ' for a check whose own insert or update failed above.
        If gSupportSubTablesPopulate = True Then
            ' The child passes walk the whole list again, one full walk per child table. All
            ' linked transactions are written first, then all expense lines, then all top-level
            ' item lines, then all item groups with their nested lines.
            For Each objcheck In _checkList
                ' Stored linked transaction rows are replaced when the check now brings at least
                ' one. A check whose list is empty only has its earlier rows deleted.
                If objcheck.linkedTxnList.Count > 0 Then
                    ' Cancellation is checked once per check that has linked transactions, not
                    ' once per row. A long list runs to its end after cancel is requested.
                    If gCancel = True Then
                        ' Returning here leaves the linked transactions of earlier checks already
                        ' replaced and those of later checks untouched. The expense, item and
                        ' group passes do not run at all.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' The delete must come before the inserts. Otherwise rows sent again for the
                    ' same check would be added next to the rows stored by the previous run.
                    DeleteChildRecordFromDB("linkedtxnret", objcheck.TxnID)

                    ' StatusEvent fires once for each check that has linked transactions, so the
                    ' same text repeats for every such check.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' rowcount restarts at 0 for each check. It feeds only the progress event and
                    ' is never added to gRecordSent, gRowsAdded or gRowsUpdated, so child rows
                    ' leave all three counters unchanged.
                    Dim rowcount As Long = 0
                    ' Progress here counts rows within one check. RecordEvent restarts from 1 for
                    ' each check, with that check's list size as the total.
                    Dim ttlcount As Long = objcheck.linkedTxnList.Count
                    ' Rows are inserted in list order. With three linked transactions, the
                    ' progress events read 1 of 3, 2 of 3 and 3 of 3.
                    For Each objLinkedTxn In objcheck.linkedTxnList
                        ' Each row has its own Try. One bad row is logged, and the remaining rows
                        ' of the same check are still inserted.
                        Try
                            ' The counter is raised before anything in the row can throw, so a row
                            ' that fails still advances the progress count.
                            rowcount = rowcount + 1

                            RaiseEvent RecordEvent(rowcount, ttlcount)
                            ' The lists are reset for every row. Without this, the second row's
                            ' column list would begin with the first row's columns and would name
                            ' them twice.
                            sqlQuery_column = ""
                            sqlQuery_value = ""
                            sqlQuery_insert = "INSERT INTO linkedtxnret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' This TxnID is read from objLinkedTxn, not from the check. It is
                                ' the only column written without a leading comma, so it must stay
                                ' first.
                                If objLinkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", objLinkedTxn.TxnID)
                                    sqlQuery_column = sqlQuery_column & "TxnID"
                                    sqlQuery_value = sqlQuery_value & "@TxnID"
                                End If

                                If objLinkedTxn.TxnType <> "" Then
                                    ' TxnType and LinkType are stored as the text received. No
                                    ' check against a fixed set of values is made here.
                                    .Parameters.AddWithValue("@TxnType", objLinkedTxn.TxnType)
                                    sqlQuery_column = sqlQuery_column & ",TxnType"
                                    sqlQuery_value = sqlQuery_value & ",@TxnType"
                                End If

                                If objLinkedTxn.TxnDate <> "" Then
                                    ' TxnDate uses Convert.ToDateTime with the current culture,
                                    ' the same rule as the check's own dates. Text it cannot parse
                                    ' loses only this linked row.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(objLinkedTxn.TxnDate))
                                    sqlQuery_column = sqlQuery_column & ",TxnDate"
                                    sqlQuery_value = sqlQuery_value & ",@TxnDate"
                                End If

                                If objLinkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", objLinkedTxn.RefNumber)
                                    sqlQuery_column = sqlQuery_column & ",RefNumber"
                                    sqlQuery_value = sqlQuery_value & ",@RefNumber"
                                End If
                                If objLinkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", objLinkedTxn.LinkType)
                                    sqlQuery_column = sqlQuery_column & ",LinkType"
                                    sqlQuery_value = sqlQuery_value & ",@LinkType"
                                End If
                                If objLinkedTxn.Amount <> "" Then
                                    ' Amount uses the invariant culture, so a linked amount of
                                    ' "-50.00" becomes the Decimal -50.00 whatever the machine's
                                    ' settings.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(objLinkedTxn.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    sqlQuery_column = sqlQuery_column & ",Amount"
                                    sqlQuery_value = sqlQuery_value & ",@Amount"
                                End If

                                If objLinkedTxn.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the linked row as received. This
                                    ' code never fills it from objcheck.TxnID, so the value that
                                    ' ties a stored row to its check is whatever the row already
                                    ' carries.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", objLinkedTxn.PARENT_IDKEY)
                                    sqlQuery_column = sqlQuery_column & ",PARENT_IDKEY"
                                    sqlQuery_value = sqlQuery_value & ",@PARENT_IDKEY"
                                End If

                                ' CStr makes the empty test work whatever type SeqNum is declared
                                ' with. The value is then parsed as a 32-bit integer; text such as
                                ' "1.0" throws and loses only this row.
                                If Not CStr(objLinkedTxn.SeqNum) = "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(objLinkedTxn.SeqNum))
                                    sqlQuery_column = sqlQuery_column & ",SeqNum"
                                    sqlQuery_value = sqlQuery_value & ",@SeqNum"
                                End If

                                ' For a row with TxnID, TxnType and Amount, the text is "INSERT
                                ' INTO linkedtxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' @TxnID,@TxnType,@Amount )".
                                sqlQuery_insert = sqlQuery_insert & sqlQuery_column & " ) VALUES ( " & sqlQuery_value & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlQuery_insert
                            End With
                            ' This pass sends no START TRANSACTION or COMMIT of its own. Each row
                            ' is a separate statement, and in this code a failure of one row does
                            ' not undo the rows inserted before it.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Catch ex As Exception
                            ' If the failure came after the row's own Dispose, the command is
                            ' disposed a second time here. If ExecuteNonQuery threw first, this is
                            ' the only Dispose it gets.
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' The TxnID logged here is the linked transaction's own, not the
                            ' check's.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & objLinkedTxn.TxnID & ". " & sqlQuery_insert & " " & ex.Message, gMyName, False)
                            ' The error record is filed under "LinkedTxn" with the linked
                            ' transaction's TxnID. The owning check's TxnID is not part of the
                            ' record.
                            NewError("LinkedTxn", "Populating MySQL server db", ex.Message, objLinkedTxn.TxnID, Nothing)
                        End Try
                    Next
                Else
                    ' A check with no linked transactions still gets this delete, so rows stored
                    ' for it by an earlier run are removed. No cancel test runs on this branch; a
                    ' cancel takes effect only at the next check that does have linked rows.
                    DeleteChildRecordFromDB("linkedtxnret", objcheck.TxnID)
                End If
            Next

            ' In this second child walk, the expense lines of each check are deleted by the
            ' check's TxnID, the same key the linked-transaction pass used.
            For Each objcheck In _checkList
                ' Expense lines follow the same replace rule. Stored rows for the check are always
                ' deleted, and new ones are inserted only when it brings at least one expense line.
                If objcheck.expenseLineRetList.Count > 0 Then
                    ' This is the same per-check cancel rule as in the linked pass. Returning here
                    ' leaves all linked-transaction work done and the item and group passes
                    ' unstarted.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' The stored expense lines are removed before any new line is inserted. A run
                    ' that sends two lines where the last run sent three leaves two, provided
                    ' every insert succeeds.
                    DeleteChildRecordFromDB("expenselineret", objcheck.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    Dim rowcount As Long = 0
                    Dim ttlcount As Long = objcheck.expenseLineRetList.Count
                    For Each objExpenseLineRet In objcheck.expenseLineRetList
                        Try
                            rowcount = rowcount + 1

                            RaiseEvent RecordEvent(rowcount, ttlcount)
                            sqlQuery_column = ""
                            sqlQuery_value = ""
                            ' Each expense line starts a new statement. The table prefix is set
                            ' here, and the column and value lists are closed into it at the end
                            ' of the With block.
                            sqlQuery_insert = "INSERT INTO expenselineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID is the only column in this statement without a leading
                                ' comma. It must stay first in both the column list and the value
                                ' list.
                                If objExpenseLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", objExpenseLineRet.TxnLineID)
                                    sqlQuery_column = sqlQuery_column & "TxnLineID"
                                    sqlQuery_value = sqlQuery_value & "@TxnLineID"
                                End If
                                If objExpenseLineRet.AccountRef_ListID <> "" Then
                                    ' The expense account is a ListID/FullName pair. When only one
                                    ' half is given, only that column is written, and the other
                                    ' takes the table default.
                                    .Parameters.AddWithValue("@AccountRef_ListID", objExpenseLineRet.AccountRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",AccountRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@AccountRef_ListID"
                                End If
                                If objExpenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", objExpenseLineRet.AccountRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",AccountRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@AccountRef_FullName"
                                End If
                                If objExpenseLineRet.Amount <> "" Then
                                    ' Line amounts are parsed with the invariant culture, so
                                    ' "19.99" gives 19.99. Text with a currency sign, such as
                                    ' "$19.99", does not parse, and only this line is lost.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(objExpenseLineRet.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    sqlQuery_column = sqlQuery_column & ",Amount"
                                    sqlQuery_value = sqlQuery_value & ",@Amount"
                                End If

                                If objExpenseLineRet.Memo <> "" Then
                                    .Parameters.AddWithValue("@Memo", objExpenseLineRet.Memo)
                                    sqlQuery_column = sqlQuery_column & ",Memo"
                                    sqlQuery_value = sqlQuery_value & ",@Memo"
                                End If
                                If objExpenseLineRet.CustomerRef_ListID <> "" Then
                                    ' Customer and class follow the same paired pattern. Each of
                                    ' the four columns is tested and written independently.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", objExpenseLineRet.CustomerRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",CustomerRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@CustomerRef_ListID"
                                End If
                                If objExpenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", objExpenseLineRet.CustomerRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",CustomerRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@CustomerRef_FullName"
                                End If
                                If objExpenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", objExpenseLineRet.ClassRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",ClassRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@ClassRef_ListID"
                                End If
                                If objExpenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", objExpenseLineRet.ClassRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",ClassRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@ClassRef_FullName"
                                End If

                                If objExpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", objExpenseLineRet.SalesTaxCodeRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",SalesTaxCodeRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@SalesTaxCodeRef_ListID"
                                End If
                                If objExpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", objExpenseLineRet.SalesTaxCodeRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",SalesTaxCodeRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@SalesTaxCodeRef_FullName"
                                End If

                                If objExpenseLineRet.BillableStatus <> "" Then
                                    ' BillableStatus is passed as the text received. It is not
                                    ' mapped to a number or checked against a list.
                                    .Parameters.AddWithValue("@BillableStatus", objExpenseLineRet.BillableStatus)
                                    sqlQuery_column = sqlQuery_column & ",BillableStatus"
                                    sqlQuery_value = sqlQuery_value & ",@BillableStatus"
                                End If

                                If objExpenseLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", objExpenseLineRet.SalesRepRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",SalesRepRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@SalesRepRef_ListID"
                                End If
                                If objExpenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", objExpenseLineRet.SalesRepRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",SalesRepRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@SalesRepRef_FullName"
                                End If

                                ' The fifteen custom fields are copied as text with no conversion.
                                ' An empty one is left out of the statement like any other field.
                                If objExpenseLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", objExpenseLineRet.CustomField1)
                                    sqlQuery_column = sqlQuery_column & ",CustomField1"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField1"
                                End If
                                ' The custom fields always appear in ascending order in the column
                                ' list, with gaps where a field is empty. With fields 1 and 3 set,
                                ' the list gains ",CustomField1,CustomField3" and the value list
                                ' ",@CustomField1,@CustomField3".
                                If objExpenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", objExpenseLineRet.CustomField2)
                                    sqlQuery_column = sqlQuery_column & ",CustomField2"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField2"
                                End If
                                If objExpenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", objExpenseLineRet.CustomField3)
                                    sqlQuery_column = sqlQuery_column & ",CustomField3"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField3"
                                End If
                                If objExpenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", objExpenseLineRet.CustomField4)
                                    sqlQuery_column = sqlQuery_column & ",CustomField4"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField4"
                                End If
                                If objExpenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", objExpenseLineRet.CustomField5)
                                    sqlQuery_column = sqlQuery_column & ",CustomField5"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField5"
                                End If
                                If objExpenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", objExpenseLineRet.CustomField6)
                                    sqlQuery_column = sqlQuery_column & ",CustomField6"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField6"
                                End If
                                If objExpenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", objExpenseLineRet.CustomField7)
                                    sqlQuery_column = sqlQuery_column & ",CustomField7"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField7"
                                End If
                                If objExpenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", objExpenseLineRet.CustomField8)
                                    sqlQuery_column = sqlQuery_column & ",CustomField8"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField8"
                                End If
                                If objExpenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", objExpenseLineRet.CustomField9)
                                    sqlQuery_column = sqlQuery_column & ",CustomField9"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField9"
                                End If
                                If objExpenseLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", objExpenseLineRet.CustomField10)
                                    sqlQuery_column = sqlQuery_column & ",CustomField10"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField10"
                                End If
                                If objExpenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", objExpenseLineRet.CustomField11)
                                    sqlQuery_column = sqlQuery_column & ",CustomField11"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField11"
                                End If
                                If objExpenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", objExpenseLineRet.CustomField12)
                                    sqlQuery_column = sqlQuery_column & ",CustomField12"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField12"
                                End If
                                If objExpenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", objExpenseLineRet.CustomField13)
                                    sqlQuery_column = sqlQuery_column & ",CustomField13"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField13"
                                End If
                                If objExpenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", objExpenseLineRet.CustomField14)
                                    sqlQuery_column = sqlQuery_column & ",CustomField14"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField14"
                                End If
                                If objExpenseLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", objExpenseLineRet.CustomField15)
                                    sqlQuery_column = sqlQuery_column & ",CustomField15"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField15"
                                End If

                                If objExpenseLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the expense line itself. In this
                                    ' pass the check object supplies only the list, the count and
                                    ' the delete key, never a column value.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", objExpenseLineRet.PARENT_IDKEY)
                                    sqlQuery_column = sqlQuery_column & ",PARENT_IDKEY"
                                    sqlQuery_value = sqlQuery_value & ",@PARENT_IDKEY"
                                End If

                                If Not CStr(objExpenseLineRet.SeqNum) = "" Then
                                    ' SeqNum is tested through CStr and then parsed, so "12" gives
                                    ' 12. An empty value leaves the column out of the statement
                                    ' entirely rather than writing 0.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(objExpenseLineRet.SeqNum))
                                    sqlQuery_column = sqlQuery_column & ",SeqNum"
                                    sqlQuery_value = sqlQuery_value & ",@SeqNum"
                                End If

                                ' With TxnLineID, AccountRef_ListID, Amount and SeqNum set, the
                                ' statement is "INSERT INTO expenselineret (
                                ' TxnLineID,AccountRef_ListID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@AccountRef_ListID,@Amount,@SeqNum )".
                                sqlQuery_insert = sqlQuery_insert & sqlQuery_column & " ) VALUES ( " & sqlQuery_value & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlQuery_insert
                            End With
                            ' A failure here loses only this line. The loop moves on to the next
                            ' expense line of the same check, and the check's own row is not
                            ' touched.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' The log names the line's TxnLineID and the statement built so far.
                            ' The check's TxnID does not appear, so a failed line is traced back
                            ' to its check only through the line ID.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & objExpenseLineRet.TxnLineID & ". " & sqlQuery_insert & " " & ex.Message, gMyName, False)
                            ' The error record for an expense line is filed with its TxnLineID,
                            ' the same ID shown in the log entry above.
                            NewError("ExpenseLineRet", "Populating MySQL server db", ex.Message, objExpenseLineRet.TxnLineID, Nothing)
                        End Try
                    Next
                Else
                    ' The same empty-list rule applies as in the linked pass: the check's stored
                    ' expense lines are deleted, nothing is inserted, and no cancel test runs on
                    ' this branch.
                    DeleteChildRecordFromDB("expenselineret", objcheck.TxnID)
                End If
            Next

            ' By the time this walk starts, the linked-transaction and expense work for every
            ' check has finished. A cancel seen in this pass therefore leaves those two tables
            ' fully replaced.
            For Each objcheck In _checkList
                ' Item lines are replaced per check under the same rule as the other child tables.
                ' This pass reads only the check's own itemLineRetList; lines nested inside item
                ' groups are written in the last pass.
                If objcheck.itemLineRetList.Count > 0 Then
                    ' As in the other passes, the test runs only for checks that have item lines.
                    ' The Else branch below still deletes for every earlier check that has none.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' This delete is keyed on the check's TxnID. The item-group pass later deletes
                    ' item lines again, keyed on each group line's TxnLineID.
                    DeleteChildRecordFromDB("itemlineret", objcheck.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim rowcount As Long = 0
                    ' ttlcount counts only top-level item lines. Lines nested inside groups are
                    ' not included here, and the group pass raises no progress event for them.
                    Dim ttlcount As Long = objcheck.itemLineRetList.Count
                    For Each objItemLineRet In objcheck.itemLineRetList
                        Try
                            rowcount = rowcount + 1

                            RaiseEvent RecordEvent(rowcount, ttlcount)
                            sqlQuery_column = ""
                            sqlQuery_value = ""
                            sqlQuery_insert = "INSERT INTO itemlineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                If objItemLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", objItemLineRet.TxnLineID)
                                    sqlQuery_column = sqlQuery_column & "TxnLineID"
                                    sqlQuery_value = sqlQuery_value & "@TxnLineID"
                                End If

                                ' Item, sales rep, inventory site and site location are each
                                ' stored as a ListID/FullName pair, written column by column.
                                If objItemLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", objItemLineRet.ItemRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",ItemRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@ItemRef_ListID"
                                End If
                                If objItemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", objItemLineRet.ItemRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",ItemRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@ItemRef_FullName"
                                End If

                                If objItemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", objItemLineRet.SalesRepRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",SalesRepRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@SalesRepRef_ListID"
                                End If
                                If objItemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", objItemLineRet.SalesRepRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",SalesRepRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@SalesRepRef_FullName"
                                End If

                                If objItemLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", objItemLineRet.InvSiteRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",InvSiteRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@InvSiteRef_ListID"
                                End If
                                If objItemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", objItemLineRet.InvSiteRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",InvSiteRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@InvSiteRef_FullName"
                                End If

                                If objItemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", objItemLineRet.InvSiteLocRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",InvSiteLocRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@InvSiteLocRef_ListID"
                                End If
                                If objItemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", objItemLineRet.InvSiteLocRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",InvSiteLocRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are plain text. A line may carry
                                ' either, both or neither, and each is written independently.
                                If objItemLineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", objItemLineRet.SerialNumber)
                                    sqlQuery_column = sqlQuery_column & ",SerialNumber"
                                    sqlQuery_value = sqlQuery_value & ",@SerialNumber"
                                End If
                                If objItemLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", objItemLineRet.LotNumber)
                                    sqlQuery_column = sqlQuery_column & ",LotNumber"
                                    sqlQuery_value = sqlQuery_value & ",@LotNumber"
                                End If

                                ' The property is Desc, but the column and the parameter are both
                                ' named Description.
                                If objItemLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", objItemLineRet.Desc)
                                    sqlQuery_column = sqlQuery_column & ",Description"
                                    sqlQuery_value = sqlQuery_value & ",@Description"
                                End If

                                If objItemLineRet.Quantity <> "" Then
                                    ' Quantity goes through Decimal, so fractional quantities such
                                    ' as "2.5" keep their fraction.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(objItemLineRet.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                    sqlQuery_column = sqlQuery_column & ",Quantity"
                                    sqlQuery_value = sqlQuery_value & ",@Quantity"
                                End If
                                ' UnitOfMeasure is text and is kept apart from the
                                ' OverrideUOMSetRef pair below. The three values are not checked
                                ' against each other.
                                If objItemLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", objItemLineRet.UnitOfMeasure)
                                    sqlQuery_column = sqlQuery_column & ",UnitOfMeasure"
                                    sqlQuery_value = sqlQuery_value & ",@UnitOfMeasure"
                                End If
                                If objItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", objItemLineRet.OverrideUOMSetRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",OverrideUOMSetRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@OverrideUOMSetRef_ListID"
                                End If
                                If objItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", objItemLineRet.OverrideUOMSetRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",OverrideUOMSetRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@OverrideUOMSetRef_FullName"
                                End If

                                If objItemLineRet.Cost <> "" Then
                                    ' Cost and Amount are parsed separately. The code does not
                                    ' compute Amount from Quantity and Cost, so a line with
                                    ' Quantity "2", Cost "5.00" and Amount "9.00" is stored with
                                    ' those three values as given.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(objItemLineRet.Cost, System.Globalization.CultureInfo.InvariantCulture))
                                    sqlQuery_column = sqlQuery_column & ",Cost"
                                    sqlQuery_value = sqlQuery_value & ",@Cost"
                                End If

                                If objItemLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(objItemLineRet.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    sqlQuery_column = sqlQuery_column & ",Amount"
                                    sqlQuery_value = sqlQuery_value & ",@Amount"
                                End If

                                If objItemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", objItemLineRet.CustomerRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",CustomerRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@CustomerRef_ListID"
                                End If
                                If objItemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", objItemLineRet.CustomerRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",CustomerRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@CustomerRef_FullName"
                                End If
                                If objItemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", objItemLineRet.ClassRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",ClassRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@ClassRef_ListID"
                                End If
                                If objItemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", objItemLineRet.ClassRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",ClassRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@ClassRef_FullName"
                                End If

                                If objItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", objItemLineRet.SalesTaxCodeRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",SalesTaxCodeRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@SalesTaxCodeRef_ListID"
                                End If
                                If objItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", objItemLineRet.SalesTaxCodeRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",SalesTaxCodeRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@SalesTaxCodeRef_FullName"
                                End If

                                If objItemLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", objItemLineRet.BillableStatus)
                                    sqlQuery_column = sqlQuery_column & ",BillableStatus"
                                    sqlQuery_value = sqlQuery_value & ",@BillableStatus"
                                End If

                                ' LinkedTxnID and LinkedTxnLineID are copied as text into the item
                                ' line's own row. No row is written to linkedtxnret for them.
                                If objItemLineRet.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", objItemLineRet.LinkedTxnID)
                                    sqlQuery_column = sqlQuery_column & ",LinkedTxnID"
                                    sqlQuery_value = sqlQuery_value & ",@LinkedTxnID"
                                End If
                                If objItemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", objItemLineRet.LinkedTxnLineID)
                                    sqlQuery_column = sqlQuery_column & ",LinkedTxnLineID"
                                    sqlQuery_value = sqlQuery_value & ",@LinkedTxnLineID"
                                End If

                                If objItemLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", objItemLineRet.CustomField1)
                                    sqlQuery_column = sqlQuery_column & ",CustomField1"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField1"
                                End If
                                If objItemLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", objItemLineRet.CustomField2)
                                    sqlQuery_column = sqlQuery_column & ",CustomField2"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField2"
                                End If
                                If objItemLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", objItemLineRet.CustomField3)
                                    sqlQuery_column = sqlQuery_column & ",CustomField3"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField3"
                                End If
                                If objItemLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", objItemLineRet.CustomField4)
                                    sqlQuery_column = sqlQuery_column & ",CustomField4"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField4"
                                End If
                                If objItemLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", objItemLineRet.CustomField5)
                                    sqlQuery_column = sqlQuery_column & ",CustomField5"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField5"
                                End If
                                If objItemLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", objItemLineRet.CustomField6)
                                    sqlQuery_column = sqlQuery_column & ",CustomField6"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField6"
                                End If
                                If objItemLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", objItemLineRet.CustomField7)
                                    sqlQuery_column = sqlQuery_column & ",CustomField7"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField7"
                                End If
                                If objItemLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", objItemLineRet.CustomField8)
                                    sqlQuery_column = sqlQuery_column & ",CustomField8"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField8"
                                End If
                                If objItemLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", objItemLineRet.CustomField9)
                                    sqlQuery_column = sqlQuery_column & ",CustomField9"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField9"
                                End If
                                If objItemLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", objItemLineRet.CustomField10)
                                    sqlQuery_column = sqlQuery_column & ",CustomField10"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField10"
                                End If
                                If objItemLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", objItemLineRet.CustomField11)
                                    sqlQuery_column = sqlQuery_column & ",CustomField11"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField11"
                                End If
                                If objItemLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", objItemLineRet.CustomField12)
                                    sqlQuery_column = sqlQuery_column & ",CustomField12"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField12"
                                End If
                                If objItemLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", objItemLineRet.CustomField13)
                                    sqlQuery_column = sqlQuery_column & ",CustomField13"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField13"
                                End If
                                If objItemLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", objItemLineRet.CustomField14)
                                    sqlQuery_column = sqlQuery_column & ",CustomField14"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField14"
                                End If
                                If objItemLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", objItemLineRet.CustomField15)
                                    sqlQuery_column = sqlQuery_column & ",CustomField15"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField15"
                                End If

                                ' PARENT_IDKEY and GroupPARENT_IDKEY are both copied from the line
                                ' as received. For a top-level item line, this code sets neither
                                ' value itself.
                                If objItemLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", objItemLineRet.PARENT_IDKEY)
                                    sqlQuery_column = sqlQuery_column & ",PARENT_IDKEY"
                                    sqlQuery_value = sqlQuery_value & ",@PARENT_IDKEY"
                                End If
                                If objItemLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", objItemLineRet.GroupPARENT_IDKEY)
                                    sqlQuery_column = sqlQuery_column & ",GroupPARENT_IDKEY"
                                    sqlQuery_value = sqlQuery_value & ",@GroupPARENT_IDKEY"
                                End If

                                If Not CStr(objItemLineRet.SeqNum) = "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(objItemLineRet.SeqNum))
                                    sqlQuery_column = sqlQuery_column & ",SeqNum"
                                    sqlQuery_value = sqlQuery_value & ",@SeqNum"
                                End If

                                ' A line with TxnLineID, ItemRef_FullName, Quantity and Amount
                                ' gives "INSERT INTO itemlineret (
                                ' TxnLineID,ItemRef_FullName,Quantity,Amount ) VALUES (
                                ' @TxnLineID,@ItemRef_FullName,@Quantity,@Amount )".
                                sqlQuery_insert = sqlQuery_insert & sqlQuery_column & " ) VALUES ( " & sqlQuery_value & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlQuery_insert
                            End With
                            ' The group pass sends START TRANSACTION and COMMIT around its nested
                            ' lines. This pass sends neither, so each top-level line is a separate
                            ' statement.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & objItemLineRet.TxnLineID & ". " & sqlQuery_insert & " " & ex.Message, gMyName, False)
                            ' Like the expense-line error above, this error record carries the
                            ' line's TxnLineID.
                            NewError("ItemLineRet", "Populating MySQL server db", ex.Message, objItemLineRet.TxnLineID, Nothing)
                        End Try
                    Next
                Else
                    ' This branch runs for a check with no top-level item lines, even when the
                    ' check has item groups. The nested lines of those groups are written
                    ' afterwards by the group pass, after its own delete.
                    DeleteChildRecordFromDB("itemlineret", objcheck.TxnID)
                End If
            Next

            For Each objcheck In _checkList
                ' This pass runs after the item-line pass. As a result, that pass's delete for the
                ' same check cannot remove the nested item lines written here.
                If objcheck.itemGroupLineRetList.Count > 0 Then
                    ' Cancellation is tested once per check here. Once a group's nested lines have
                    ' started, they run to the end or to the first failure.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Group rows are replaced when the check has at least one group line. A check
                    ' without group lines only has its stored group rows deleted; their nested item
                    ' lines stay.
                    DeleteChildRecordFromDB("itemgrouplineret", objcheck.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim rowcount As Long = 0
                    ' ttlcount counts group rows only. The nested item lines of each group add
                    ' nothing to the progress total.
                    Dim ttlcount As Long = objcheck.itemGroupLineRetList.Count
                    For Each objItemGroupLineRet In objcheck.itemGroupLineRetList
                        Try
                            rowcount = rowcount + 1

                            RaiseEvent RecordEvent(rowcount, ttlcount)
                            sqlQuery_column = ""
                            sqlQuery_value = ""
                            sqlQuery_insert = "INSERT INTO itemgrouplineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                If objItemGroupLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", objItemGroupLineRet.TxnLineID)
                                    sqlQuery_column = sqlQuery_column & "TxnLineID"
                                    sqlQuery_value = sqlQuery_value & "@TxnLineID"
                                End If

                                ' A group row stores the ItemRef pair and the ItemGroupRef pair
                                ' side by side. Each of the four columns is written only when its
                                ' text is non-empty.
                                If objItemGroupLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", objItemGroupLineRet.ItemRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",ItemRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@ItemRef_ListID"
                                End If
                                If objItemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", objItemGroupLineRet.ItemRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",ItemRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@ItemRef_FullName"
                                End If

                                If objItemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", objItemGroupLineRet.ItemGroupRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",ItemGroupRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@ItemGroupRef_ListID"
                                End If
                                If objItemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", objItemGroupLineRet.ItemGroupRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",ItemGroupRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@ItemGroupRef_FullName"
                                End If

                                If objItemGroupLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", objItemGroupLineRet.Desc)
                                    sqlQuery_column = sqlQuery_column & ",Description"
                                    sqlQuery_value = sqlQuery_value & ",@Description"
                                End If

                                If objItemGroupLineRet.Quantity <> "" Then
                                    ' Group Quantity uses the invariant culture, like the line
                                    ' quantities, so "3" gives 3 and "1.5" gives 1.5.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(objItemGroupLineRet.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                    sqlQuery_column = sqlQuery_column & ",Quantity"
                                    sqlQuery_value = sqlQuery_value & ",@Quantity"
                                End If
                                If objItemGroupLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", objItemGroupLineRet.UnitOfMeasure)
                                    sqlQuery_column = sqlQuery_column & ",UnitOfMeasure"
                                    sqlQuery_value = sqlQuery_value & ",@UnitOfMeasure"
                                End If
                                If objItemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", objItemGroupLineRet.OverrideUOMSetRef_ListID)
                                    sqlQuery_column = sqlQuery_column & ",OverrideUOMSetRef_ListID"
                                    sqlQuery_value = sqlQuery_value & ",@OverrideUOMSetRef_ListID"
                                End If
                                If objItemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", objItemGroupLineRet.OverrideUOMSetRef_FullName)
                                    sqlQuery_column = sqlQuery_column & ",OverrideUOMSetRef_FullName"
                                    sqlQuery_value = sqlQuery_value & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Groups carry TotalAmount rather than Amount. It is converted to
                                ' Decimal in the same way.
                                If objItemGroupLineRet.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(objItemGroupLineRet.TotalAmount, System.Globalization.CultureInfo.InvariantCulture))
                                    sqlQuery_column = sqlQuery_column & ",TotalAmount"
                                    sqlQuery_value = sqlQuery_value & ",@TotalAmount"
                                End If

                                If objItemGroupLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", objItemGroupLineRet.CustomField1)
                                    sqlQuery_column = sqlQuery_column & ",CustomField1"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField1"
                                End If
                                If objItemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", objItemGroupLineRet.CustomField2)
                                    sqlQuery_column = sqlQuery_column & ",CustomField2"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField2"
                                End If
                                If objItemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", objItemGroupLineRet.CustomField3)
                                    sqlQuery_column = sqlQuery_column & ",CustomField3"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField3"
                                End If
                                If objItemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", objItemGroupLineRet.CustomField4)
                                    sqlQuery_column = sqlQuery_column & ",CustomField4"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField4"
                                End If
                                If objItemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", objItemGroupLineRet.CustomField5)
                                    sqlQuery_column = sqlQuery_column & ",CustomField5"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField5"
                                End If
                                If objItemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", objItemGroupLineRet.CustomField6)
                                    sqlQuery_column = sqlQuery_column & ",CustomField6"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField6"
                                End If
                                If objItemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", objItemGroupLineRet.CustomField7)
                                    sqlQuery_column = sqlQuery_column & ",CustomField7"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField7"
                                End If
                                If objItemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", objItemGroupLineRet.CustomField8)
                                    sqlQuery_column = sqlQuery_column & ",CustomField8"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField8"
                                End If
                                If objItemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", objItemGroupLineRet.CustomField9)
                                    sqlQuery_column = sqlQuery_column & ",CustomField9"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField9"
                                End If
                                If objItemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", objItemGroupLineRet.CustomField10)
                                    sqlQuery_column = sqlQuery_column & ",CustomField10"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField10"
                                End If
                                If objItemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", objItemGroupLineRet.CustomField11)
                                    sqlQuery_column = sqlQuery_column & ",CustomField11"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField11"
                                End If
                                If objItemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", objItemGroupLineRet.CustomField12)
                                    sqlQuery_column = sqlQuery_column & ",CustomField12"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField12"
                                End If
                                If objItemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", objItemGroupLineRet.CustomField13)
                                    sqlQuery_column = sqlQuery_column & ",CustomField13"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField13"
                                End If
                                If objItemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", objItemGroupLineRet.CustomField14)
                                    sqlQuery_column = sqlQuery_column & ",CustomField14"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField14"
                                End If
                                If objItemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", objItemGroupLineRet.CustomField15)
                                    sqlQuery_column = sqlQuery_column & ",CustomField15"
                                    sqlQuery_value = sqlQuery_value & ",@CustomField15"
                                End If

                                If objItemGroupLineRet.PARENT_IDKEY <> "" Then
                                    ' The group row's PARENT_IDKEY is copied from the group
                                    ' object, not set from the check.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", objItemGroupLineRet.PARENT_IDKEY)
                                    sqlQuery_column = sqlQuery_column & ",PARENT_IDKEY"
                                    sqlQuery_value = sqlQuery_value & ",@PARENT_IDKEY"
                                End If

                                If Not CStr(objItemGroupLineRet.SeqNum) = "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(objItemGroupLineRet.SeqNum))
                                    sqlQuery_column = sqlQuery_column & ",SeqNum"
                                    sqlQuery_value = sqlQuery_value & ",@SeqNum"
                                End If

                                ' A group with TxnLineID, ItemGroupRef_FullName and TotalAmount
                                ' gives "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_FullName,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_FullName,@TotalAmount )".
                                sqlQuery_insert = sqlQuery_insert & sqlQuery_column & " ) VALUES ( " & sqlQuery_value & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlQuery_insert
                            End With
                            ' The group row is written before its nested lines. If this insert
                            ' throws, the Catch skips the nested delete and inserts as well, so
                            ' the group's stored item lines stay as they were.
                            commandMySQL.ExecuteNonQuery()
                            ' The group's command is disposed here because commandMySQL is
                            ' reassigned for each nested line below, and this is the last point at
                            ' which the group's command is used.
                            commandMySQL.Dispose()
                            ' Nested item lines are cleared by the group line's TxnLineID rather
                            ' than the check's TxnID. This runs only after the group row itself
                            ' was written. The delete and the nested inserts run in one transaction.
                            ExecMySQLTxnText("START TRANSACTION")
                            ' Each group passes its own TxnLineID to the delete, once per group,
                            ' before its nested lines are inserted.
                            DeleteChildRecordFromDB("itemlineret", objItemGroupLineRet.TxnLineID)
                            ' Nested lines share the group's Try. The first nested line that fails
                            ' stops the rest of that group's lines, and the error is filed under
                            ' the group's TxnLineID. The group row stays; the delete and any nested
                            ' lines already inserted are rolled back. No RecordEvent is raised for
                            ' nested lines, and cancellation is not checked between them.
                            For Each objItemLineRet In objItemGroupLineRet.itemLineRetList
                                ' The lists are reset for every nested line. Without this, the
                                ' second nested line's column list would begin with the first
                                ' line's columns and would name them twice.
                                sqlQuery_column = ""
                                sqlQuery_value = ""
                                sqlQuery_insert = "INSERT INTO itemlineret ( "
                                ' Each nested line gets a new command stored in the same field. If
                                ' one throws, the Catch disposes that line's command.
                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    .Parameters.Clear()

                                    ' The same column rules apply as in the item-line pass:
                                    ' TxnLineID comes first with no leading comma, and Desc is
                                    ' stored as Description.
                                    If objItemLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", objItemLineRet.TxnLineID)
                                        sqlQuery_column = sqlQuery_column & "TxnLineID"
                                        sqlQuery_value = sqlQuery_value & "@TxnLineID"
                                    End If

                                    If objItemLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", objItemLineRet.ItemRef_ListID)
                                        sqlQuery_column = sqlQuery_column & ",ItemRef_ListID"
                                        sqlQuery_value = sqlQuery_value & ",@ItemRef_ListID"
                                    End If
                                    If objItemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", objItemLineRet.ItemRef_FullName)
                                        sqlQuery_column = sqlQuery_column & ",ItemRef_FullName"
                                        sqlQuery_value = sqlQuery_value & ",@ItemRef_FullName"
                                    End If

                                    If objItemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", objItemLineRet.SalesRepRef_ListID)
                                        sqlQuery_column = sqlQuery_column & ",SalesRepRef_ListID"
                                        sqlQuery_value = sqlQuery_value & ",@SalesRepRef_ListID"
                                    End If
                                    If objItemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", objItemLineRet.SalesRepRef_FullName)
                                        sqlQuery_column = sqlQuery_column & ",SalesRepRef_FullName"
                                        sqlQuery_value = sqlQuery_value & ",@SalesRepRef_FullName"
                                    End If

                                    If objItemLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", objItemLineRet.InvSiteRef_ListID)
                                        sqlQuery_column = sqlQuery_column & ",InvSiteRef_ListID"
                                        sqlQuery_value = sqlQuery_value & ",@InvSiteRef_ListID"
                                    End If
                                    If objItemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", objItemLineRet.InvSiteRef_FullName)
                                        sqlQuery_column = sqlQuery_column & ",InvSiteRef_FullName"
                                        sqlQuery_value = sqlQuery_value & ",@InvSiteRef_FullName"
                                    End If

                                    If objItemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", objItemLineRet.InvSiteLocRef_ListID)
                                        sqlQuery_column = sqlQuery_column & ",InvSiteLocRef_ListID"
                                        sqlQuery_value = sqlQuery_value & ",@InvSiteLocRef_ListID"
                                    End If
                                    If objItemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", objItemLineRet.InvSiteLocRef_FullName)
                                        sqlQuery_column = sqlQuery_column & ",InvSiteLocRef_FullName"
                                        sqlQuery_value = sqlQuery_value & ",@InvSiteLocRef_FullName"
                                    End If

                                    If objItemLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", objItemLineRet.SerialNumber)
                                        sqlQuery_column = sqlQuery_column & ",SerialNumber"
                                        sqlQuery_value = sqlQuery_value & ",@SerialNumber"
                                    End If
                                    If objItemLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", objItemLineRet.LotNumber)
                                        sqlQuery_column = sqlQuery_column & ",LotNumber"
                                        sqlQuery_value = sqlQuery_value & ",@LotNumber"
                                    End If

                                    If objItemLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", objItemLineRet.Desc)
                                        sqlQuery_column = sqlQuery_column & ",Description"
                                        sqlQuery_value = sqlQuery_value & ",@Description"
                                    End If

                                    If objItemLineRet.Quantity <> "" Then
                                        ' Nested quantities, costs and amounts use the same
                                        ' invariant-culture Decimal parsing as top-level lines. A
                                        ' Quantity of "2,5" parses as 25, because the comma is
                                        ' read as a group separator.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(objItemLineRet.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                        sqlQuery_column = sqlQuery_column & ",Quantity"
                                        sqlQuery_value = sqlQuery_value & ",@Quantity"
                                    End If
                                    If objItemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", objItemLineRet.UnitOfMeasure)
                                        sqlQuery_column = sqlQuery_column & ",UnitOfMeasure"
                                        sqlQuery_value = sqlQuery_value & ",@UnitOfMeasure"
                                    End If
                                    If objItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", objItemLineRet.OverrideUOMSetRef_ListID)
                                        sqlQuery_column = sqlQuery_column & ",OverrideUOMSetRef_ListID"
                                        sqlQuery_value = sqlQuery_value & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If objItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", objItemLineRet.OverrideUOMSetRef_FullName)
                                        sqlQuery_column = sqlQuery_column & ",OverrideUOMSetRef_FullName"
                                        sqlQuery_value = sqlQuery_value & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If objItemLineRet.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(objItemLineRet.Cost, System.Globalization.CultureInfo.InvariantCulture))
                                        sqlQuery_column = sqlQuery_column & ",Cost"
                                        sqlQuery_value = sqlQuery_value & ",@Cost"
                                    End If

                                    If objItemLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(objItemLineRet.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                        sqlQuery_column = sqlQuery_column & ",Amount"
                                        sqlQuery_value = sqlQuery_value & ",@Amount"
                                    End If

                                    If objItemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", objItemLineRet.CustomerRef_ListID)
                                        sqlQuery_column = sqlQuery_column & ",CustomerRef_ListID"
                                        sqlQuery_value = sqlQuery_value & ",@CustomerRef_ListID"
                                    End If
                                    If objItemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", objItemLineRet.CustomerRef_FullName)
                                        sqlQuery_column = sqlQuery_column & ",CustomerRef_FullName"
                                        sqlQuery_value = sqlQuery_value & ",@CustomerRef_FullName"
                                    End If
                                    If objItemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", objItemLineRet.ClassRef_ListID)
                                        sqlQuery_column = sqlQuery_column & ",ClassRef_ListID"
                                        sqlQuery_value = sqlQuery_value & ",@ClassRef_ListID"
                                    End If
                                    If objItemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", objItemLineRet.ClassRef_FullName)
                                        sqlQuery_column = sqlQuery_column & ",ClassRef_FullName"
                                        sqlQuery_value = sqlQuery_value & ",@ClassRef_FullName"
                                    End If

                                    If objItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", objItemLineRet.SalesTaxCodeRef_ListID)
                                        sqlQuery_column = sqlQuery_column & ",SalesTaxCodeRef_ListID"
                                        sqlQuery_value = sqlQuery_value & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If objItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", objItemLineRet.SalesTaxCodeRef_FullName)
                                        sqlQuery_column = sqlQuery_column & ",SalesTaxCodeRef_FullName"
                                        sqlQuery_value = sqlQuery_value & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If objItemLineRet.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", objItemLineRet.BillableStatus)
                                        sqlQuery_column = sqlQuery_column & ",BillableStatus"
                                        sqlQuery_value = sqlQuery_value & ",@BillableStatus"
                                    End If

                                    If objItemLineRet.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", objItemLineRet.LinkedTxnID)
                                        sqlQuery_column = sqlQuery_column & ",LinkedTxnID"
                                        sqlQuery_value = sqlQuery_value & ",@LinkedTxnID"
                                    End If
                                    If objItemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", objItemLineRet.LinkedTxnLineID)
                                        sqlQuery_column = sqlQuery_column & ",LinkedTxnLineID"
                                        sqlQuery_value = sqlQuery_value & ",@LinkedTxnLineID"
                                    End If

                                    If objItemLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", objItemLineRet.CustomField1)
                                        sqlQuery_column = sqlQuery_column & ",CustomField1"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField1"
                                    End If
                                    If objItemLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", objItemLineRet.CustomField2)
                                        sqlQuery_column = sqlQuery_column & ",CustomField2"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField2"
                                    End If
                                    If objItemLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", objItemLineRet.CustomField3)
                                        sqlQuery_column = sqlQuery_column & ",CustomField3"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField3"
                                    End If
                                    If objItemLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", objItemLineRet.CustomField4)
                                        sqlQuery_column = sqlQuery_column & ",CustomField4"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField4"
                                    End If
                                    If objItemLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", objItemLineRet.CustomField5)
                                        sqlQuery_column = sqlQuery_column & ",CustomField5"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField5"
                                    End If
                                    If objItemLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", objItemLineRet.CustomField6)
                                        sqlQuery_column = sqlQuery_column & ",CustomField6"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField6"
                                    End If
                                    If objItemLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", objItemLineRet.CustomField7)
                                        sqlQuery_column = sqlQuery_column & ",CustomField7"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField7"
                                    End If
                                    If objItemLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", objItemLineRet.CustomField8)
                                        sqlQuery_column = sqlQuery_column & ",CustomField8"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField8"
                                    End If
                                    If objItemLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", objItemLineRet.CustomField9)
                                        sqlQuery_column = sqlQuery_column & ",CustomField9"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField9"
                                    End If
                                    If objItemLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", objItemLineRet.CustomField10)
                                        sqlQuery_column = sqlQuery_column & ",CustomField10"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField10"
                                    End If
                                    If objItemLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", objItemLineRet.CustomField11)
                                        sqlQuery_column = sqlQuery_column & ",CustomField11"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField11"
                                    End If
                                    If objItemLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", objItemLineRet.CustomField12)
                                        sqlQuery_column = sqlQuery_column & ",CustomField12"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField12"
                                    End If
                                    If objItemLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", objItemLineRet.CustomField13)
                                        sqlQuery_column = sqlQuery_column & ",CustomField13"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField13"
                                    End If
                                    If objItemLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", objItemLineRet.CustomField14)
                                        sqlQuery_column = sqlQuery_column & ",CustomField14"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField14"
                                    End If
                                    If objItemLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", objItemLineRet.CustomField15)
                                        sqlQuery_column = sqlQuery_column & ",CustomField15"
                                        sqlQuery_value = sqlQuery_value & ",@CustomField15"
                                    End If

                                    If objItemLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", objItemLineRet.PARENT_IDKEY)
                                        sqlQuery_column = sqlQuery_column & ",PARENT_IDKEY"
                                        sqlQuery_value = sqlQuery_value & ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is copied from the nested line as
                                    ' received. This code does not fill it from the group row.
                                    If objItemLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", objItemLineRet.GroupPARENT_IDKEY)
                                        sqlQuery_column = sqlQuery_column & ",GroupPARENT_IDKEY"
                                        sqlQuery_value = sqlQuery_value & ",@GroupPARENT_IDKEY"
                                    End If

                                    If Not CStr(objItemLineRet.SeqNum) = "" Then
                                        ' SeqNum for a nested line is parsed like every other
                                        ' SeqNum. A failure here throws out of the nested loop
                                        ' into the group's Catch.
                                        .Parameters.AddWithValue("@SeqNum", Integer.Parse(objItemLineRet.SeqNum))
                                        sqlQuery_column = sqlQuery_column & ",SeqNum"
                                        sqlQuery_value = sqlQuery_value & ",@SeqNum"
                                    End If

                                    ' A nested line with only TxnLineID, Amount and SeqNum set
                                    ' gives "INSERT INTO itemlineret ( TxnLineID,Amount,SeqNum )
                                    ' VALUES ( @TxnLineID,@Amount,@SeqNum )".
                                    sqlQuery_insert = sqlQuery_insert & sqlQuery_column & " ) VALUES ( " & sqlQuery_value & " )"
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlQuery_insert
                                End With
                                ' Each nested insert runs after START TRANSACTION was sent. A
                                ' throw here skips the remaining nested lines and the COMMIT.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next
                            ' COMMIT is sent only when every nested insert for this group has
                            ' returned. A group whose itemLineRetList is empty still sends START
                            ' TRANSACTION, the delete and COMMIT.
                            ExecMySQLTxnText("COMMIT")
                        Catch ex As Exception
                            ' Because the field is shared, this is the command of whichever
                            ' statement last ran or was being built: the group insert or one
                            ' nested line.
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' RollbackMySQLTxn is called on every failure in this Try. That
                            ' includes a failed group insert and a conversion error in the group
                            ' row, both of which happen before START TRANSACTION is sent.
                            RollbackMySQLTxn()
                            ' This entry uses the group's TxnLineID even when a nested item line
                            ' failed. Only the statement text in the log shows which table the
                            ' failure came from.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & objItemGroupLineRet.TxnLineID & ". " & sqlQuery_insert & " " & ex.Message, gMyName, False)
                            ' The error is filed under "ItemGroupLine" with the group's TxnLineID,
                            ' and the loop moves on to the next group of the same check.
                            NewError("ItemGroupLine", "Populating MySQL server db", ex.Message, objItemGroupLineRet.TxnLineID, Nothing)
                        End Try
                    Next
                Else
                    ' A check with no item groups has its stored group rows deleted here, with no
                    ' cancel test on this branch. This is the last statement the method runs for
                    ' such a check.
                    DeleteChildRecordFromDB("itemgrouplineret", objcheck.TxnID)
                End If
            Next
        End If
    End Sub

End Class
