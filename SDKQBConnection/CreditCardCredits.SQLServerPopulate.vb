' Writes a list of credit card credit transactions into SQL Server as one main row per transaction
' plus rows for its child lines. A single method walks the list once to update or insert each main
' row, choosing by a count of rows with the same TxnID. When sub-table population is on, it then
' walks the same list three more times: for expense lines, for item lines, and for item group
' lines with their nested item lines. Each statement is built as text naming only the non-empty
' fields, with values bound as parameters on commands held in commandSQL and run on oConnSQL.
' Progress, status and cancellation go out through events, and failures are logged per record
' while the loop moves on.
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Xml.XPath
Imports System.Xml.Serialization

Partial Public Class CreditCardCredits


    ''' <summary>
    ''' The method returns nothing; its results are database writes, the gRowsUpdated and gRowsAdded
    ''' counters, raised events and log entries. The main-row pass over the list finishes before any
    ''' child pass starts, and every pass reads the list in its given order. A record whose main-row
    ''' write failed is still visited by the child passes, which work only from that record's own
    ''' line lists. An empty list writes nothing and raises no events.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _CreditCardCreditList As List(Of CreditCardCredit))
        ' querestring is reused for every update and insert this method builds, though not for the
        ' count query, and the catch blocks put it in the log. At any moment it holds the last
        ' statement text assigned, whether complete or only partly built.
        Dim querestring As String = ""
        Dim querecounterstring As String = ""
        ' last_name collects the column list and last_value the matching parameter list for each
        ' INSERT. Every column appended to one is appended to the other in the same position, so
        ' the Nth column always lines up with the Nth parameter.
        Dim last_name As String = ""
        Dim last_value As String = ""
        ' ItemCount is an Object because ExecuteScalar returns one. The later ItemCount > 0 test
        ' is therefore a late-bound comparison against the boxed count rather than a typed integer
        ' comparison.
        Dim ItemCount As Object = 0
        ' Only the main-row statements use this constant. The child tables expenselineret,
        ' itemlineret and itemgrouplineret are written as literals, both in their INSERT text and
        ' in the DeleteChildRecordFromDB calls, so renaming a table means changing each of those
        ' places.
        Const MainTableName As String = "creditcardcredit"
        ' Each transaction is handled inside its own Try, so a failure on one record is logged and
        ' the loop carries on with the next one. A cancel request leaves the loop early.
        For Each RecordObj As CreditCardCredit In _CreditCardCreditList

            Try
                ' The same status text is raised once per record, before any database work for
                ' that record starts.
                RaiseEvent StatusEvent("Sending to database: " & "CreditCardCredit")
                ' gRecordSent is a running total that this method increments but never resets. It
                ' is incremented before the cancel check, so a record that triggers a cancel still
                ' counts as sent. If the counter starts at 0 and gtotalRecord is 40, the tenth
                ' record reports 10 of 40 through RecordEvent.
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Cancel is checked once per record, after the counters move and before the count
                ' query. Rows written for earlier records stay in place. Exit Sub also skips every
                ' sub-table pass, so no child lines are written for any record in this call once a
                ' cancel is seen here.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                '#####   MAIN LEVEL   #####
                '#####################################################################


                If (gSupportUserDataField = True) Or gAppendData = "" Or mRefreshing Then
                    ' The existence check runs only when gSupportUserDataField is True,
                    ' gAppendData is empty or a refresh is writing. When the check is skipped,
                    ' ItemCount is not refreshed. The choice between update and insert then follows
                    ' whatever ItemCount last held: 0 before any count has run, otherwise the count
                    ' from the most recent record that ran the query.
                    querecounterstring = "SELECT COUNT(*) FROM " & MainTableName & " WHERE TxnID = @TxnID"
                    ' The count command goes into commandSQL, which is not a local of this method.
                    ' That is why the catch below can dispose it if ExecuteScalar throws.
                    commandSQL = New SqlCommand(querecounterstring, oConnSQL)
                    ' If with two arguments returns the first one unless it is Nothing, so a
                    ' Nothing TxnID is bound as an empty string. SqlClient does not send a
                    ' parameter whose value is Nothing. With an empty TxnID the query counts rows
                    ' whose TxnID is empty.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(RecordObj.TxnID, ""))
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar yields a whole
                    ' number here: 0 for a new TxnID, and 1 or more when matching rows exist. With
                    ' 2 matching rows the update branch runs once and its WHERE clause changes
                    ' both rows.
                    ItemCount = commandSQL.ExecuteScalar
                    ' The count command is disposed before commandSQL is reassigned to a fresh
                    ' command for the update or insert.
                    commandSQL.Dispose()
                End If
                '#####################################################################


                '#####   UPDATE SECTION   #####
                If ItemCount > 0 Then


                    ' Worked example: a record with only TimeModified and Amount set builds
                    ' "UPDATE creditcardcredit Set
                    ' ,TimeModified=@TimeModified,Amount=@Amount,LSData=@LSData", and then the
                    ' WHERE clause is added. A field left empty in the record writes no SET entry,
                    ' so that column keeps whatever the table already held.
                    querestring = "UPDATE " & MainTableName & " Set "
                    ' A new command is created for each statement, so parameters bound for one
                    ' record cannot carry into the next. The connection, command type and text are
                    ' attached only after all parameters have been added.
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET entry written without a leading comma; a
                        ' comma left in front when it is missing is removed below, and every later
                        ' column adds its own comma. In Visual Basic a Nothing string compares
                        ' equal to "", so this test and every other one like it skip Nothing as
                        ' well as empty text.
                        ' Convert.ToDateTime parses with the current culture. Text that carries a
                        ' UTC offset is shifted to the local time of this machine, and the offset
                        ' itself is not kept.
                        If RecordObj.TimeCreated <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(RecordObj.TimeCreated))
                            ' Add SQL string.
                            querestring = querestring & "TimeCreated=@TimeCreated"
                        End If
                        ' From this field on, each present value adds its own leading comma, so
                        ' any combination of present fields produces entries separated by exactly
                        ' one comma.
                        If RecordObj.TimeModified <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(RecordObj.TimeModified))
                            ' Add SQL string.
                            querestring = querestring & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is bound as text exactly as read; it is not parsed or
                        ' checked.
                        If RecordObj.EditSequence <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@EditSequence", RecordObj.EditSequence)
                            ' Add SQL string.
                            querestring = querestring & ",EditSequence=@EditSequence"
                        End If
                        ' Integer.Parse accepts only a whole number in Int32 range, with an
                        ' optional sign and surrounding spaces, under the current culture. "1042"
                        ' binds as 1042. "1042.0" or "1,042" raise FormatException, and anything
                        ' above 2147483647 raises OverflowException. Either exception sends this
                        ' record to the catch, so no update is run for it.
                        If RecordObj.TxnNumber <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(RecordObj.TxnNumber))
                            ' Add SQL string.
                            querestring = querestring & ",TxnNumber=@TxnNumber"
                        End If
                        ' The ListID and FullName halves of each reference are tested separately.
                        ' A record that carries only one half updates that column and leaves the
                        ' other as it is.
                        If RecordObj.AccountRef_ListID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@AccountRef_ListID", RecordObj.AccountRef_ListID)
                            ' Add SQL string.
                            querestring = querestring & ",AccountRef_ListID=@AccountRef_ListID"
                        End If
                        ' The FullName half is bound as text, with no lookup against the ListID
                        ' half.
                        If RecordObj.AccountRef_FullName <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@AccountRef_FullName", RecordObj.AccountRef_FullName)
                            ' Add SQL string.
                            querestring = querestring & ",AccountRef_FullName=@AccountRef_FullName"
                        End If
                        ' The payee reference follows the same paired rule as the account
                        ' reference, and both halves are bound as strings.
                        If RecordObj.PayeeEntityRef_ListID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", RecordObj.PayeeEntityRef_ListID)
                            ' Add SQL string.
                            querestring = querestring & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If
                        ' As with the other FullName values, the payee name is sent unchanged.
                        If RecordObj.PayeeEntityRef_FullName <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", RecordObj.PayeeEntityRef_FullName)
                            ' Add SQL string.
                            querestring = querestring & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If
                        ' TxnDate goes through the same culture-dependent Convert.ToDateTime as
                        ' the time stamps. A value with no time part becomes midnight of that day.
                        If RecordObj.TxnDate <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(RecordObj.TxnDate))
                            ' Add SQL string.
                            querestring = querestring & ",TxnDate=@TxnDate"
                        End If
                        ' Convert.ToDecimal parses with the invariant culture's separators, so
                        ' "12.50" is sent as the decimal 12.50 whatever the machine's decimal
                        ' separator. A parse failure sends the whole record to the catch. The same
                        ' holds for ExchangeRate and AmountInHomeCurrency below.
                        If RecordObj.Amount <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(RecordObj.Amount, System.Globalization.CultureInfo.InvariantCulture))
                            ' Add SQL string.
                            querestring = querestring & ",Amount=@Amount"
                        End If
                        ' The currency reference halves are bound as text and passed through
                        ' unchanged.
                        If RecordObj.CurrencyRef_ListID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", RecordObj.CurrencyRef_ListID)
                            ' Add SQL string.
                            querestring = querestring & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        ' As with the other references, the currency FullName is written only when
                        ' present.
                        If RecordObj.CurrencyRef_FullName <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@CurrencyRef_FullName", RecordObj.CurrencyRef_FullName)
                            ' Add SQL string.
                            querestring = querestring & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' Under the invariant culture, Convert.ToDecimal applies the Number style
                        ' rules. "1,234.5" is accepted as 1234.5, while an exponent form such as
                        ' "1.2E3" raises FormatException.
                        If RecordObj.ExchangeRate <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(RecordObj.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
                            ' Add SQL string.
                            querestring = querestring & ",ExchangeRate=@ExchangeRate"
                        End If
                        ' AmountInHomeCurrency is parsed and bound on its own, like Amount and
                        ' ExchangeRate. Nothing here checks how the three values relate to one
                        ' another.
                        If RecordObj.AmountInHomeCurrency <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(RecordObj.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
                            ' Add SQL string.
                            querestring = querestring & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        ' RefNumber is bound as text, so a value such as "007" keeps its leading
                        ' zeros.
                        If RecordObj.RefNumber <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@RefNumber", RecordObj.RefNumber)
                            ' Add SQL string.
                            querestring = querestring & ",RefNumber=@RefNumber"
                        End If
                        ' The parameter is named @FooMemo while the column is [Memo]. Renaming
                        ' either one means changing both the AddWithValue call and the SET text,
                        ' or the server rejects the statement because the variable is not
                        ' declared.
                        If RecordObj.Memo <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@FooMemo", RecordObj.Memo)
                            ' Add SQL string.
                            querestring = querestring & ",[Memo]=@FooMemo"
                        End If
                        ' Convert.ToBoolean accepts "True" or "False" in any letter case, with
                        ' surrounding spaces allowed. Anything else, including "1" or "0", raises
                        ' FormatException and sends the record to the catch. The value is bound as
                        ' a Boolean, which SqlClient sends as a bit.
                        If RecordObj.IsTaxIncluded <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(RecordObj.IsTaxIncluded))
                            ' Add SQL string.
                            querestring = querestring & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' The sales tax code reference uses the same paired ListID and FullName
                        ' rule as the other references.
                        If RecordObj.SalesTaxCodeRef_ListID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", RecordObj.SalesTaxCodeRef_ListID)
                            ' Add SQL string.
                            querestring = querestring & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        ' The tax code name is sent as given text.
                        If RecordObj.SalesTaxCodeRef_FullName <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", RecordObj.SalesTaxCodeRef_FullName)
                            ' Add SQL string.
                            querestring = querestring & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID is bound as a string without any format check, so the
                        ' column receives the text as given.
                        If RecordObj.ExternalGUID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@ExternalGUID", RecordObj.ExternalGUID)
                            ' Add SQL string.
                            querestring = querestring & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is set to an empty string on every update. It is the one SET
                        ' entry with no test, so the SET list is never empty, even when every
                        ' field of the record is blank. The insert branch leaves LSData out, so a
                        ' new row gets whatever the table supplies for that column.
                        .Parameters.AddWithValue("@LSData", "")
                        ' This entry carries its own leading comma, like every column after
                        ' TimeCreated.
                        querestring = querestring & ",LSData=@LSData"
                        ' UserData is written only when present, so an empty UserData leaves the
                        ' stored value alone on update.
                        If RecordObj.UserData <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@UserData", RecordObj.UserData)
                            ' Add SQL string.
                            querestring = querestring & ",UserData=@UserData"
                        End If

                        ' The update is keyed on TxnID, the same value the count query matched.
                        ' The parameter is bound here, after all the SET columns. SqlClient
                        ' matches parameters by name, so their order in the collection does not
                        ' matter.
                        ' Format field.
                        .Parameters.AddWithValue("@TxnID", If(RecordObj.TxnID, ""))
                        ' Add SQL string.
                        querestring &= " WHERE TxnID=@TxnID"
                        ' Replace removes the comma that a missing TimeCreated leaves straight
                        ' after Set. "UPDATE creditcardcredit Set ,EditSequence=@EditSequence,..."
                        ' becomes "UPDATE creditcardcredit Set EditSequence=@EditSequence,...".
                        ' The match is case-sensitive and includes both spaces, so changing the
                        ' case or spacing of the opening text means changing this pattern with it.
                        querestring = querestring.Replace(" Set ,", " Set ")
                        ' Specify the SqlConnection that the SqlCommand uses.
                        .Connection = oConnSQL
                        ' Set the type of command.
                        .CommandType = CommandType.Text
                        ' Load the SqlCommand object with the SQL string.
                        .CommandText = querestring
                    End With
                    ' ExecuteNonQuery returns the number of affected rows, and that number is
                    ' discarded. An update that happens to match no row still counts as updated
                    ' below.
                    commandSQL.ExecuteNonQuery()
                    ' The command is disposed on the success path here, and on the failure path by
                    ' the catch.
                    commandSQL.Dispose()
                    ' gRowsUpdated rises by one per update statement that ran without throwing,
                    ' however many rows the statement changed.
                    gRowsUpdated += 1
                    '#####   END UPDATE SECTION   #####
                Else

                    '#####   INSERT SECTION   #####
                    last_name = ""
                    ' Both lists are cleared so that nothing from an earlier record or child line
                    ' carries into this column list.
                    last_value = ""
                    ' The insert text is assembled from three pieces once all fields have been
                    ' checked: this opening, the column list in last_name, and the parameter list
                    ' in last_value.
                    querestring = "INSERT INTO " & MainTableName & " ( "


                    ' A fresh command is created for the insert, and its parameters are bound
                    ' while the two lists grow.
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is the one column appended without a leading comma, so it opens
                        ' both lists. Every column after it adds a comma in front, which keeps the
                        ' column list and the parameter list the same length and in the same
                        ' order.
                        If RecordObj.TxnID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@TxnID", RecordObj.TxnID)
                            ' Add SQL string.
                            last_name &= "TxnID"
                            last_value = last_value & "@TxnID"
                        End If

                        ' TimeCreated and TimeModified use the same culture-dependent date
                        ' conversion as in the update branch.
                        If RecordObj.TimeCreated <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(RecordObj.TimeCreated))
                            ' Add SQL string.

                            last_name = last_name & ",TimeCreated"
                            last_value = last_value & ",@TimeCreated"

                        End If
                        If RecordObj.TimeModified <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(RecordObj.TimeModified))
                            ' Add SQL string.

                            last_name = last_name & ",TimeModified"
                            last_value = last_value & ",@TimeModified"

                        End If
                        ' EditSequence is stored as received text, as on update.
                        If RecordObj.EditSequence <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@EditSequence", RecordObj.EditSequence)
                            ' Add SQL string.

                            last_name = last_name & ",EditSequence"
                            last_value = last_value & ",@EditSequence"

                        End If
                        ' TxnNumber follows the same whole-number rule as in the update. A failure
                        ' here means no row is inserted for this record.
                        If RecordObj.TxnNumber <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(RecordObj.TxnNumber))
                            ' Add SQL string.

                            last_name = last_name & ",TxnNumber"
                            last_value = last_value & ",@TxnNumber"

                        End If
                        ' Reference halves are tested and added one at a time here too, so an
                        ' insert may carry a ListID without its FullName, or the reverse.
                        If RecordObj.AccountRef_ListID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@AccountRef_ListID", RecordObj.AccountRef_ListID)
                            ' Add SQL string.

                            last_name = last_name & ",AccountRef_ListID"
                            last_value = last_value & ",@AccountRef_ListID"

                        End If
                        If RecordObj.AccountRef_FullName <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@AccountRef_FullName", RecordObj.AccountRef_FullName)
                            ' Add SQL string.

                            last_name = last_name & ",AccountRef_FullName"
                            last_value = last_value & ",@AccountRef_FullName"

                        End If
                        If RecordObj.PayeeEntityRef_ListID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", RecordObj.PayeeEntityRef_ListID)
                            ' Add SQL string.

                            last_name = last_name & ",PayeeEntityRef_ListID"
                            last_value = last_value & ",@PayeeEntityRef_ListID"

                        End If
                        If RecordObj.PayeeEntityRef_FullName <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", RecordObj.PayeeEntityRef_FullName)
                            ' Add SQL string.

                            last_name = last_name & ",PayeeEntityRef_FullName"
                            last_value = last_value & ",@PayeeEntityRef_FullName"

                        End If
                        ' TxnDate uses the current-culture date parsing described for the update
                        ' branch.
                        If RecordObj.TxnDate <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(RecordObj.TxnDate))
                            ' Add SQL string.

                            last_name = last_name & ",TxnDate"
                            last_value = last_value & ",@TxnDate"

                        End If
                        ' Amount follows the invariant decimal rules already described, so
                        ' "250.00" binds as 250.00.
                        If RecordObj.Amount <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(RecordObj.Amount, System.Globalization.CultureInfo.InvariantCulture))
                            ' Add SQL string.

                            last_name = last_name & ",Amount"
                            last_value = last_value & ",@Amount"

                        End If
                        If RecordObj.CurrencyRef_ListID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", RecordObj.CurrencyRef_ListID)
                            ' Add SQL string.

                            last_name = last_name & ",CurrencyRef_ListID"
                            last_value = last_value & ",@CurrencyRef_ListID"

                        End If
                        If RecordObj.CurrencyRef_FullName <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@CurrencyRef_FullName", RecordObj.CurrencyRef_FullName)
                            ' Add SQL string.

                            last_name = last_name & ",CurrencyRef_FullName"
                            last_value = last_value & ",@CurrencyRef_FullName"

                        End If
                        If RecordObj.ExchangeRate <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(RecordObj.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
                            ' Add SQL string.

                            last_name = last_name & ",ExchangeRate"
                            last_value = last_value & ",@ExchangeRate"

                        End If
                        If RecordObj.AmountInHomeCurrency <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(RecordObj.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
                            ' Add SQL string.

                            last_name = last_name & ",AmountInHomeCurrency"
                            last_value = last_value & ",@AmountInHomeCurrency"

                        End If
                        ' RefNumber stays text, keeping any leading zeros.
                        If RecordObj.RefNumber <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@RefNumber", RecordObj.RefNumber)
                            ' Add SQL string.

                            last_name = last_name & ",RefNumber"
                            last_value = last_value & ",@RefNumber"

                        End If
                        ' The same @FooMemo parameter and bracketed [Memo] column pairing is used
                        ' as in the update's Memo entry.
                        If RecordObj.Memo <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@FooMemo", RecordObj.Memo)
                            ' Add SQL string.

                            last_name = last_name & ",[Memo]"
                            last_value = last_value & ",@FooMemo"

                        End If
                        ' IsTaxIncluded follows the same Convert.ToBoolean rule as on update, and
                        ' only "True" or "False" text gets through.
                        If RecordObj.IsTaxIncluded <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(RecordObj.IsTaxIncluded))
                            ' Add SQL string.

                            last_name = last_name & ",IsTaxIncluded"
                            last_value = last_value & ",@IsTaxIncluded"

                        End If
                        If RecordObj.SalesTaxCodeRef_ListID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", RecordObj.SalesTaxCodeRef_ListID)
                            ' Add SQL string.

                            last_name = last_name & ",SalesTaxCodeRef_ListID"
                            last_value = last_value & ",@SalesTaxCodeRef_ListID"

                        End If
                        If RecordObj.SalesTaxCodeRef_FullName <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", RecordObj.SalesTaxCodeRef_FullName)
                            ' Add SQL string.

                            last_name = last_name & ",SalesTaxCodeRef_FullName"
                            last_value = last_value & ",@SalesTaxCodeRef_FullName"

                        End If
                        ' ExternalGUID is inserted as text only when present; otherwise the table
                        ' decides its value.
                        If RecordObj.ExternalGUID <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@ExternalGUID", RecordObj.ExternalGUID)
                            ' Add SQL string.

                            last_name = last_name & ",ExternalGUID"
                            last_value = last_value & ",@ExternalGUID"

                        End If
                        ' UserData is the last column. Unlike the update, the insert has no LSData
                        ' entry.
                        If RecordObj.UserData <> "" Then
                            ' Format field.
                            .Parameters.AddWithValue("@UserData", RecordObj.UserData)
                            ' Add SQL string.

                            last_name = last_name & ",UserData"
                            last_value = last_value & ",@UserData"

                        End If

                        ' Worked example: a record with TxnID, TxnDate and Amount set gives
                        ' "INSERT INTO creditcardcredit ( TxnID,TxnDate,Amount ) VALUES (
                        ' @TxnID,@TxnDate,@Amount )". Columns not named take the table's default
                        ' or NULL.
                        querestring = querestring & last_name & " ) " & "VALUES ( " & last_value & " )"
                        ' Specify the SqlConnection that the SqlCommand uses.
                        .Connection = oConnSQL
                        ' Set the type of command.
                        .CommandType = CommandType.Text
                        ' Load the SqlCommand object with the SQL string.
                        .CommandText = querestring
                    End With
                    ' The insert runs on oConnSQL, like the count query. Any error the server
                    ' raises for this statement ends up in the catch.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' gRowsAdded rises by one per insert that ran without throwing.
                    gRowsAdded += 1
                    '#####   END INSERT SECTION   #####
                End If
                '#####################################################################
            Catch ex As Exception
                ' commandSQL holds whichever command was last assigned. That is the count command
                ' if ExecuteScalar failed, or the update or insert command if building or running
                ' it failed.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The log line carries the TxnID, the statement text and the exception message,
                ' and VB's & turns a Nothing TxnID into empty text. If the count query failed,
                ' querestring still holds the previous record's statement, or is empty on the
                ' first record.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & RecordObj.TxnID & ". " & querestring & " " & ex.Message, gMyName, False)
                ' NewError is given TableNameQB and the exception message. After this the loop
                ' continues with the next record.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try

        Next


        '#####   SUB LEVEL   #####
        '#####################################################################
        If gSupportSubTablesPopulate = True Then
            'ExpenseLineRetList
            For Each RecordObj As CreditCardCredit In _CreditCardCreditList
                ' Only transactions with at least one expense line reach the block below. For a
                ' transaction whose list is now empty, the Else branch only deletes the expense
                ' line rows already in the table.
                If RecordObj.expenseLineRetList.Count > 0 Then
                    ' Each transaction's expense lines get their own Try. A failure affects only
                    ' that transaction's lines, and the pass carries on with the next transaction.
                    Try
                        ' Cancel is checked before BEGIN TRANSACTION is sent, so leaving here
                        ' never abandons a transaction begun by this pass. A transaction with no
                        ' expense lines skips this check, and its delete in the Else branch still
                        ' runs.
                        If gCancel = True Then
                            ' CancelEvent is raised before leaving, so listeners learn that the
                            ' remaining transactions and passes were skipped.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If



                        ' Old lines for this transaction are removed before the new ones are
                        ' inserted, so sending the same transaction twice does not duplicate its
                        ' lines. The delete and the inserts run in one database transaction. If an
                        ' insert below fails, both are rolled back and the transaction keeps the
                        ' lines it had.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' DeleteChildRecordFromDB is given the child table name and the parent
                        ' TxnID. It is called after BEGIN TRANSACTION and before any new line is
                        ' inserted.
                        DeleteChildRecordFromDB("expenselineret", RecordObj.TxnID)
                        ' The status text names the child table being written, and it is raised
                        ' once per transaction that has expense lines.
                        RaiseEvent StatusEvent("Sending to database: " & "ExpenseLineRet")

                        ' recordcount2 and recordcounttotal2 restart for every transaction.
                        ' RecordEvent therefore reports progress within one transaction's lines,
                        ' such as 1 of 3, 2 of 3, 3 of 3, rather than across the whole list.
                        Dim recordcount2 As Long = 0
                        Dim recordcounttotal2 As Long = RecordObj.expenseLineRetList.Count
                        ' Each expense line becomes one INSERT, and the lines are written in list
                        ' order.
                        For Each RecordObj2 As ExpenseLineRet In RecordObj.expenseLineRetList
                            recordcount2 += 1
                            RaiseEvent RecordEvent(recordcount2, recordcounttotal2)
                            'OK SET VARIABLE
                            last_name = ""
                            ' The shared list variables are cleared for each line, because they
                            ' still hold the previous line's or the main row's columns.
                            last_value = ""
                            ' The child INSERT is built the same way as the main-row insert, from
                            ' a fresh column list and parameter list.
                            querestring = "INSERT INTO expenselineret ( "


                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a comma, as TxnID does for
                                ' the main row. Every later column brings its own comma.
                                If RecordObj2.TxnLineID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@TxnLineID", RecordObj2.TxnLineID)
                                    ' Add SQL string.

                                    last_name &= "TxnLineID"
                                    last_value = last_value & "@TxnLineID"

                                End If
                                ' The account reference halves of a line are written independently
                                ' of each other, as on the main row.
                                If RecordObj2.AccountRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@AccountRef_ListID", RecordObj2.AccountRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",AccountRef_ListID"
                                    last_value = last_value & ",@AccountRef_ListID"

                                End If
                                If RecordObj2.AccountRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@AccountRef_FullName", RecordObj2.AccountRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",AccountRef_FullName"
                                    last_value = last_value & ",@AccountRef_FullName"

                                End If
                                ' Line amounts use invariant decimal parsing, so "-12.5" binds as
                                ' -12.5. A bad amount fails this line and, through the catch,
                                ' every line of this transaction.
                                If RecordObj2.Amount <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(RecordObj2.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    ' Add SQL string.

                                    last_name = last_name & ",Amount"
                                    last_value = last_value & ",@Amount"

                                End If
                                ' Memo uses the @FooMemo name with a bracketed [Memo] column here
                                ' as well.
                                If RecordObj2.Memo <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@FooMemo", RecordObj2.Memo)
                                    ' Add SQL string.

                                    last_name = last_name & ",[Memo]"
                                    last_value = last_value & ",@FooMemo"

                                End If
                                ' Customer, class, sales tax code and sales rep references all
                                ' follow the same rule: each half is written only when present.
                                If RecordObj2.CustomerRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", RecordObj2.CustomerRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomerRef_ListID"
                                    last_value = last_value & ",@CustomerRef_ListID"

                                End If
                                If RecordObj2.CustomerRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomerRef_FullName", RecordObj2.CustomerRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomerRef_FullName"
                                    last_value = last_value & ",@CustomerRef_FullName"

                                End If
                                If RecordObj2.ClassRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@ClassRef_ListID", RecordObj2.ClassRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",ClassRef_ListID"
                                    last_value = last_value & ",@ClassRef_ListID"

                                End If
                                If RecordObj2.ClassRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@ClassRef_FullName", RecordObj2.ClassRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",ClassRef_FullName"
                                    last_value = last_value & ",@ClassRef_FullName"

                                End If
                                If RecordObj2.SalesTaxCodeRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", RecordObj2.SalesTaxCodeRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",SalesTaxCodeRef_ListID"
                                    last_value = last_value & ",@SalesTaxCodeRef_ListID"

                                End If
                                If RecordObj2.SalesTaxCodeRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", RecordObj2.SalesTaxCodeRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",SalesTaxCodeRef_FullName"
                                    last_value = last_value & ",@SalesTaxCodeRef_FullName"

                                End If
                                ' BillableStatus is stored as text, as received.
                                If RecordObj2.BillableStatus <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@BillableStatus", RecordObj2.BillableStatus)
                                    ' Add SQL string.

                                    last_name = last_name & ",BillableStatus"
                                    last_value = last_value & ",@BillableStatus"

                                End If
                                If RecordObj2.SalesRepRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", RecordObj2.SalesRepRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",SalesRepRef_ListID"
                                    last_value = last_value & ",@SalesRepRef_ListID"

                                End If
                                If RecordObj2.SalesRepRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", RecordObj2.SalesRepRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",SalesRepRef_FullName"
                                    last_value = last_value & ",@SalesRepRef_FullName"

                                End If
                                ' The fifteen custom fields are written as plain text in numeric
                                ' order, each one only when present.
                                If RecordObj2.CustomField1 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField1", RecordObj2.CustomField1)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField1"
                                    last_value = last_value & ",@CustomField1"

                                End If
                                If RecordObj2.CustomField2 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField2", RecordObj2.CustomField2)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField2"
                                    last_value = last_value & ",@CustomField2"

                                End If
                                If RecordObj2.CustomField3 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField3", RecordObj2.CustomField3)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField3"
                                    last_value = last_value & ",@CustomField3"

                                End If
                                If RecordObj2.CustomField4 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField4", RecordObj2.CustomField4)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField4"
                                    last_value = last_value & ",@CustomField4"

                                End If
                                If RecordObj2.CustomField5 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField5", RecordObj2.CustomField5)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField5"
                                    last_value = last_value & ",@CustomField5"

                                End If
                                If RecordObj2.CustomField6 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField6", RecordObj2.CustomField6)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField6"
                                    last_value = last_value & ",@CustomField6"

                                End If
                                If RecordObj2.CustomField7 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField7", RecordObj2.CustomField7)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField7"
                                    last_value = last_value & ",@CustomField7"

                                End If
                                If RecordObj2.CustomField8 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField8", RecordObj2.CustomField8)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField8"
                                    last_value = last_value & ",@CustomField8"

                                End If
                                If RecordObj2.CustomField9 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField9", RecordObj2.CustomField9)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField9"
                                    last_value = last_value & ",@CustomField9"

                                End If
                                If RecordObj2.CustomField10 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField10", RecordObj2.CustomField10)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField10"
                                    last_value = last_value & ",@CustomField10"

                                End If
                                If RecordObj2.CustomField11 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField11", RecordObj2.CustomField11)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField11"
                                    last_value = last_value & ",@CustomField11"

                                End If
                                If RecordObj2.CustomField12 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField12", RecordObj2.CustomField12)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField12"
                                    last_value = last_value & ",@CustomField12"

                                End If
                                If RecordObj2.CustomField13 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField13", RecordObj2.CustomField13)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField13"
                                    last_value = last_value & ",@CustomField13"

                                End If
                                If RecordObj2.CustomField14 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField14", RecordObj2.CustomField14)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField14"
                                    last_value = last_value & ",@CustomField14"

                                End If
                                If RecordObj2.CustomField15 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField15", RecordObj2.CustomField15)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField15"
                                    last_value = last_value & ",@CustomField15"

                                End If

                                ' PARENT_IDKEY is taken from the line object and is not copied
                                ' from RecordObj.TxnID here. When it is empty, the column is left
                                ' out of the insert.
                                If RecordObj2.PARENT_IDKEY <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", RecordObj2.PARENT_IDKEY)
                                    ' Add SQL string.

                                    last_name = last_name & ",PARENT_IDKEY"
                                    last_value = last_value & ",@PARENT_IDKEY"

                                End If

                                ' CStr turns SeqNum into text for the empty test. Integer.Parse
                                ' then needs that text to be a whole number in Int32 range under
                                ' the current culture. "3" binds as 3, while "3.0" raises
                                ' FormatException, which rolls back this transaction's lines.
                                If CStr(RecordObj2.SeqNum) <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(RecordObj2.SeqNum))
                                    ' Add SQL string.

                                    last_name = last_name & ",SeqNum"
                                    last_value = last_value & ",@SeqNum"

                                End If

                                ' The lists are joined into statements such as "INSERT INTO
                                ' expenselineret ( TxnLineID,Amount,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@PARENT_IDKEY,@SeqNum )".
                                querestring &= last_name & " ) " & "VALUES ( " & last_value & " )"
                                ' Specify the SqlConnection that the SqlCommand uses.
                                .Connection = oConnSQL
                                ' Set the type of command.
                                .CommandType = CommandType.Text
                                ' Load the SqlCommand object with the SQL string.
                                .CommandText = querestring
                            End With
                            ' Each line runs as its own statement inside the open transaction.
                            ' Nothing is committed until every line of this transaction has gone
                            ' through.
                            commandSQL.ExecuteNonQuery()
                            ' The line command is disposed before commandSQL is reassigned for the
                            ' next line.
                            commandSQL.Dispose()

                        Next
                        ' COMMIT TRANSACTION is reached only when the delete and every insert for
                        ' this transaction succeeded, so the new lines become permanent together.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' Disposing here covers a line command that failed while being built or
                        ' run. It happens before the rollback is requested.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' RollbackSQLServerTxn is called right after the dispose and before
                        ' logging. The next transaction's BEGIN TRANSACTION is sent only after
                        ' this call returns.
                        RollbackSQLServerTxn()
                        ' The log names the parent TxnID. It also includes the statement of the
                        ' line being written at the failure, or the previous statement text if the
                        ' delete call threw first.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & RecordObj.TxnID & ". " & querestring & " " & ex.Message, gMyName, False)
                        ' The error is reported against TableNameQB, the same as main-row
                        ' failures, so it does not name the child table.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' For a transaction with no expense lines, this delete is the only work done.
                    ' It runs outside any Try and without BEGIN TRANSACTION, so an exception here
                    ' leaves SQLServerPopulate at once and the remaining transactions and passes
                    ' are not written.
                    DeleteChildRecordFromDB("expenselineret", RecordObj.TxnID)
                End If
            Next

            'ItemLineRetList
            For Each RecordObj As CreditCardCredit In _CreditCardCreditList
                ' The same rule applies as for expense lines. A transaction with no item lines
                ' only has the rows already in itemlineret deleted.
                If RecordObj.itemLineRetList.Count > 0 Then
                    ' Each transaction's item lines get their own Try, as with expense lines, and
                    ' the pass continues after a failure.
                    Try
                        ' As in the expense pass, cancel is checked before BEGIN TRANSACTION, and
                        ' only for transactions that have item lines.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If


                        ' This delete runs before any item group line is written. The group pass
                        ' further down writes nested item lines into this same table. The delete
                        ' and the inserts run in one database transaction.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' Item lines belonging directly to the transaction are cleared here by
                        ' TxnID. Item lines nested under group lines are cleared in the group pass
                        ' by the group line's TxnLineID instead.
                        DeleteChildRecordFromDB("itemlineret", RecordObj.TxnID)

                        ' The status text is raised once per transaction that has item lines.
                        RaiseEvent StatusEvent("Sending to database: " & "ItemLineRet")

                        ' The progress counters restart for each transaction, so RecordEvent
                        ' reports the position within this transaction's item lines.
                        Dim recordcount2 As Long = 0
                        Dim recordcounttotal2 As Long = RecordObj.itemLineRetList.Count
                        ' Each top-level item line becomes one itemlineret row, written in list
                        ' order.
                        For Each RecordObj2 As ItemLineRet In RecordObj.itemLineRetList
                            recordcount2 += 1
                            RaiseEvent RecordEvent(recordcount2, recordcounttotal2)
                            'OK SET VARIABLE
                            last_name = ""
                            last_value = ""
                            ' Top-level item lines and the nested lines of group lines share this
                            ' table and the same set of columns.
                            querestring = "INSERT INTO itemlineret ( "


                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID opens the lists here, as in every child insert.
                                If RecordObj2.TxnLineID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@TxnLineID", RecordObj2.TxnLineID)
                                    ' Add SQL string.

                                    last_name &= "TxnLineID"
                                    last_value = last_value & "@TxnLineID"

                                End If
                                ' The item reference halves are written independently, each only
                                ' when present.
                                If RecordObj2.ItemRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@ItemRef_ListID", RecordObj2.ItemRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",ItemRef_ListID"
                                    last_value = last_value & ",@ItemRef_ListID"

                                End If
                                If RecordObj2.ItemRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@ItemRef_FullName", RecordObj2.ItemRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",ItemRef_FullName"
                                    last_value = last_value & ",@ItemRef_FullName"

                                End If
                                If RecordObj2.SalesRepRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", RecordObj2.SalesRepRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",SalesRepRef_ListID"
                                    last_value = last_value & ",@SalesRepRef_ListID"

                                End If
                                If RecordObj2.SalesRepRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", RecordObj2.SalesRepRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",SalesRepRef_FullName"
                                    last_value = last_value & ",@SalesRepRef_FullName"

                                End If
                                ' Inventory site and site location references follow the same
                                ' paired rule as the other references.
                                If RecordObj2.InvSiteRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", RecordObj2.InvSiteRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",InvSiteRef_ListID"
                                    last_value = last_value & ",@InvSiteRef_ListID"

                                End If
                                If RecordObj2.InvSiteRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", RecordObj2.InvSiteRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",InvSiteRef_FullName"
                                    last_value = last_value & ",@InvSiteRef_FullName"

                                End If
                                If RecordObj2.InvSiteLocRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", RecordObj2.InvSiteLocRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",InvSiteLocRef_ListID"
                                    last_value = last_value & ",@InvSiteLocRef_ListID"

                                End If
                                If RecordObj2.InvSiteLocRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", RecordObj2.InvSiteLocRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",InvSiteLocRef_FullName"
                                    last_value = last_value & ",@InvSiteLocRef_FullName"

                                End If
                                ' Serial and lot numbers are stored as the given text.
                                If RecordObj2.SerialNumber <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SerialNumber", RecordObj2.SerialNumber)
                                    ' Add SQL string.

                                    last_name = last_name & ",SerialNumber"
                                    last_value = last_value & ",@SerialNumber"

                                End If
                                If RecordObj2.LotNumber <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@LotNumber", RecordObj2.LotNumber)
                                    ' Add SQL string.

                                    last_name = last_name & ",LotNumber"
                                    last_value = last_value & ",@LotNumber"

                                End If
                                ' DESC is a T-SQL keyword, so the column has to be written as
                                ' [Desc]. The parameter is @FooDesc, and both names must change
                                ' together.
                                If RecordObj2.Desc <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@FooDesc", RecordObj2.Desc)
                                    ' Add SQL string.

                                    last_name = last_name & ",[Desc]"
                                    last_value = last_value & ",@FooDesc"

                                End If
                                ' Quantity is parsed as an invariant-culture decimal, so a
                                ' fractional value such as "2.5" is kept as 2.5 rather than
                                ' rounded.
                                If RecordObj2.Quantity <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(RecordObj2.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                    ' Add SQL string.

                                    last_name = last_name & ",Quantity"
                                    last_value = last_value & ",@Quantity"

                                End If
                                ' UnitOfMeasure is stored as text alongside the optional override
                                ' unit set reference.
                                If RecordObj2.UnitOfMeasure <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@UnitOfMeasure", RecordObj2.UnitOfMeasure)
                                    ' Add SQL string.

                                    last_name = last_name & ",UnitOfMeasure"
                                    last_value = last_value & ",@UnitOfMeasure"

                                End If
                                If RecordObj2.OverrideUOMSetRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", RecordObj2.OverrideUOMSetRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",OverrideUOMSetRef_ListID"
                                    last_value = last_value & ",@OverrideUOMSetRef_ListID"

                                End If
                                If RecordObj2.OverrideUOMSetRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", RecordObj2.OverrideUOMSetRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",OverrideUOMSetRef_FullName"
                                    last_value = last_value & ",@OverrideUOMSetRef_FullName"

                                End If
                                ' Cost and Amount are parsed separately. The code does not work
                                ' out one from Quantity and the other.
                                If RecordObj2.Cost <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(RecordObj2.Cost, System.Globalization.CultureInfo.InvariantCulture))
                                    ' Add SQL string.

                                    last_name = last_name & ",Cost"
                                    last_value = last_value & ",@Cost"

                                End If
                                If RecordObj2.Amount <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(RecordObj2.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    ' Add SQL string.

                                    last_name = last_name & ",Amount"
                                    last_value = last_value & ",@Amount"

                                End If
                                If RecordObj2.CustomerRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", RecordObj2.CustomerRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomerRef_ListID"
                                    last_value = last_value & ",@CustomerRef_ListID"

                                End If
                                If RecordObj2.CustomerRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomerRef_FullName", RecordObj2.CustomerRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomerRef_FullName"
                                    last_value = last_value & ",@CustomerRef_FullName"

                                End If
                                If RecordObj2.ClassRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@ClassRef_ListID", RecordObj2.ClassRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",ClassRef_ListID"
                                    last_value = last_value & ",@ClassRef_ListID"

                                End If
                                If RecordObj2.ClassRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@ClassRef_FullName", RecordObj2.ClassRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",ClassRef_FullName"
                                    last_value = last_value & ",@ClassRef_FullName"

                                End If
                                If RecordObj2.SalesTaxCodeRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", RecordObj2.SalesTaxCodeRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",SalesTaxCodeRef_ListID"
                                    last_value = last_value & ",@SalesTaxCodeRef_ListID"

                                End If
                                If RecordObj2.SalesTaxCodeRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", RecordObj2.SalesTaxCodeRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",SalesTaxCodeRef_FullName"
                                    last_value = last_value & ",@SalesTaxCodeRef_FullName"

                                End If
                                If RecordObj2.BillableStatus <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@BillableStatus", RecordObj2.BillableStatus)
                                    ' Add SQL string.

                                    last_name = last_name & ",BillableStatus"
                                    last_value = last_value & ",@BillableStatus"

                                End If
                                ' LinkedTxnID and LinkedTxnLineID are stored as plain text, each
                                ' only when present.
                                If RecordObj2.LinkedTxnID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@LinkedTxnID", RecordObj2.LinkedTxnID)
                                    ' Add SQL string.

                                    last_name = last_name & ",LinkedTxnID"
                                    last_value = last_value & ",@LinkedTxnID"

                                End If
                                If RecordObj2.LinkedTxnLineID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@LinkedTxnLineID", RecordObj2.LinkedTxnLineID)
                                    ' Add SQL string.

                                    last_name = last_name & ",LinkedTxnLineID"
                                    last_value = last_value & ",@LinkedTxnLineID"

                                End If
                                ' The same fifteen text custom fields as for expense lines follow,
                                ' in numeric order.
                                If RecordObj2.CustomField1 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField1", RecordObj2.CustomField1)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField1"
                                    last_value = last_value & ",@CustomField1"

                                End If
                                If RecordObj2.CustomField2 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField2", RecordObj2.CustomField2)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField2"
                                    last_value = last_value & ",@CustomField2"

                                End If
                                If RecordObj2.CustomField3 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField3", RecordObj2.CustomField3)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField3"
                                    last_value = last_value & ",@CustomField3"

                                End If
                                If RecordObj2.CustomField4 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField4", RecordObj2.CustomField4)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField4"
                                    last_value = last_value & ",@CustomField4"

                                End If
                                If RecordObj2.CustomField5 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField5", RecordObj2.CustomField5)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField5"
                                    last_value = last_value & ",@CustomField5"

                                End If
                                If RecordObj2.CustomField6 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField6", RecordObj2.CustomField6)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField6"
                                    last_value = last_value & ",@CustomField6"

                                End If
                                If RecordObj2.CustomField7 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField7", RecordObj2.CustomField7)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField7"
                                    last_value = last_value & ",@CustomField7"

                                End If
                                If RecordObj2.CustomField8 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField8", RecordObj2.CustomField8)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField8"
                                    last_value = last_value & ",@CustomField8"

                                End If
                                If RecordObj2.CustomField9 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField9", RecordObj2.CustomField9)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField9"
                                    last_value = last_value & ",@CustomField9"

                                End If
                                If RecordObj2.CustomField10 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField10", RecordObj2.CustomField10)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField10"
                                    last_value = last_value & ",@CustomField10"

                                End If
                                If RecordObj2.CustomField11 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField11", RecordObj2.CustomField11)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField11"
                                    last_value = last_value & ",@CustomField11"

                                End If
                                If RecordObj2.CustomField12 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField12", RecordObj2.CustomField12)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField12"
                                    last_value = last_value & ",@CustomField12"

                                End If
                                If RecordObj2.CustomField13 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField13", RecordObj2.CustomField13)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField13"
                                    last_value = last_value & ",@CustomField13"

                                End If
                                If RecordObj2.CustomField14 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField14", RecordObj2.CustomField14)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField14"
                                    last_value = last_value & ",@CustomField14"

                                End If
                                If RecordObj2.CustomField15 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField15", RecordObj2.CustomField15)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField15"
                                    last_value = last_value & ",@CustomField15"

                                End If

                                ' PARENT_IDKEY comes from the line object, as for expense lines.
                                If RecordObj2.PARENT_IDKEY <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", RecordObj2.PARENT_IDKEY)
                                    ' Add SQL string.

                                    last_name = last_name & ",PARENT_IDKEY"
                                    last_value = last_value & ",@PARENT_IDKEY"

                                End If

                                ' GroupPARENT_IDKEY is part of the itemlineret insert, because
                                ' this table holds both top-level item lines and lines nested
                                ' under group lines. It is left out whenever the line's value is
                                ' empty.
                                If RecordObj2.GroupPARENT_IDKEY <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", RecordObj2.GroupPARENT_IDKEY)
                                    ' Add SQL string.

                                    last_name = last_name & ",GroupPARENT_IDKEY"
                                    last_value = last_value & ",@GroupPARENT_IDKEY"

                                End If

                                ' SeqNum follows the same parsing rule as for expense lines. A
                                ' FormatException or OverflowException here ends this
                                ' transaction's item lines; those inserted before it are rolled back.
                                If CStr(RecordObj2.SeqNum) <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(RecordObj2.SeqNum))
                                    ' Add SQL string.

                                    last_name = last_name & ",SeqNum"
                                    last_value = last_value & ",@SeqNum"

                                End If

                                ' The lists are joined the same way as for expense lines, with
                                ' GroupPARENT_IDKEY, when present, placed just before SeqNum.
                                querestring &= last_name & " ) " & "VALUES ( " & last_value & " )"
                                ' Specify the SqlConnection that the SqlCommand uses.
                                .Connection = oConnSQL
                                ' Set the type of command.
                                .CommandType = CommandType.Text
                                ' Load the SqlCommand object with the SQL string.
                                .CommandText = querestring
                            End With
                            ' Each item line runs as one statement inside the transaction begun
                            ' for this parent.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' The commit covers the TxnID delete and every top-level item line of this
                        ' transaction.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' Disposes whichever line command was being built or run when the failure
                        ' happened.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The rollback is requested before the error is logged, as in the expense
                        ' pass.
                        RollbackSQLServerTxn()
                        ' The error is logged with the parent transaction's TxnID. The loop then
                        ' moves on to the next transaction's item lines; the delete and the lines
                        ' already inserted for this one are rolled back.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & RecordObj.TxnID & ". " & querestring & " " & ex.Message, gMyName, False)
                        ' As elsewhere, the error is reported against TableNameQB.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As with expense lines, this delete runs outside any Try and outside a
                    ' transaction, so an exception here ends the whole method.
                    DeleteChildRecordFromDB("itemlineret", RecordObj.TxnID)
                End If
            Next

            'ItemGroupLineRetList
            For Each RecordObj As CreditCardCredit In _CreditCardCreditList
                ' Group lines are handled in a third pass over the same list, after all top-level
                ' item lines are written. The nested itemlineret rows written here therefore come
                ' after the second pass's delete by TxnID.
                If RecordObj.itemGroupLineRetList.Count > 0 Then
                    Try
                        ' Cancel is checked once per transaction that has group lines, before its
                        ' transaction begins.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If


                        ' This removes the old group rows for this transaction. Their nested item
                        ' lines are cleared separately, once per group line, right after each
                        ' group row is inserted. All of these deletes and inserts run in one
                        ' database transaction.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The group rows for this TxnID are cleared inside the same transaction as
                        ' the group inserts that follow.
                        DeleteChildRecordFromDB("itemgrouplineret", RecordObj.TxnID)

                        ' The status text is raised once per transaction that has group lines.
                        RaiseEvent StatusEvent("Sending to database: " & "ItemGroupLine")

                        ' These counters track group lines only. Nested item lines do not move
                        ' them.
                        Dim recordcount2 As Long = 0
                        Dim recordcounttotal2 As Long = RecordObj.itemGroupLineRetList.Count
                        ' Each group line becomes one itemgrouplineret row, followed at once by
                        ' its nested item lines.
                        For Each RecordObj2 As ItemGroupLineRet In RecordObj.itemGroupLineRetList
                            recordcount2 += 1
                            RaiseEvent RecordEvent(recordcount2, recordcounttotal2)
                            'OK SET VARIABLE
                            last_name = ""
                            last_value = ""
                            ' The group insert uses the same two-list build as the other child
                            ' tables.
                            querestring = "INSERT INTO itemgrouplineret ( "

                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a comma. The same TxnLineID
                                ' is later the key for clearing this group's nested lines.
                                If RecordObj2.TxnLineID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@TxnLineID", RecordObj2.TxnLineID)
                                    ' Add SQL string.

                                    last_name = last_name & "TxnLineID"
                                    last_value = last_value & "@TxnLineID"

                                End If
                                If RecordObj2.ItemRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@ItemRef_ListID", RecordObj2.ItemRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",ItemRef_ListID"
                                    last_value = last_value & ",@ItemRef_ListID"

                                End If
                                If RecordObj2.ItemRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@ItemRef_FullName", RecordObj2.ItemRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",ItemRef_FullName"
                                    last_value = last_value & ",@ItemRef_FullName"

                                End If
                                ' The ItemGroupRef halves are written in addition to ItemRef, each
                                ' only when present.
                                If RecordObj2.ItemGroupRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", RecordObj2.ItemGroupRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",ItemGroupRef_ListID"
                                    last_value = last_value & ",@ItemGroupRef_ListID"

                                End If
                                If RecordObj2.ItemGroupRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", RecordObj2.ItemGroupRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",ItemGroupRef_FullName"
                                    last_value = last_value & ",@ItemGroupRef_FullName"

                                End If
                                ' The group description uses the same [Desc] column and @FooDesc
                                ' parameter pairing as item lines.
                                If RecordObj2.Desc <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@FooDesc", RecordObj2.Desc)
                                    ' Add SQL string.

                                    last_name = last_name & ",[Desc]"
                                    last_value = last_value & ",@FooDesc"

                                End If
                                ' The group quantity uses the invariant decimal rules, so "1.5"
                                ' binds as 1.5.
                                If RecordObj2.Quantity <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(RecordObj2.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                    ' Add SQL string.

                                    last_name = last_name & ",Quantity"
                                    last_value = last_value & ",@Quantity"

                                End If
                                If RecordObj2.UnitOfMeasure <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@UnitOfMeasure", RecordObj2.UnitOfMeasure)
                                    ' Add SQL string.

                                    last_name = last_name & ",UnitOfMeasure"
                                    last_value = last_value & ",@UnitOfMeasure"

                                End If
                                If RecordObj2.OverrideUOMSetRef_ListID <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", RecordObj2.OverrideUOMSetRef_ListID)
                                    ' Add SQL string.

                                    last_name = last_name & ",OverrideUOMSetRef_ListID"
                                    last_value = last_value & ",@OverrideUOMSetRef_ListID"

                                End If
                                If RecordObj2.OverrideUOMSetRef_FullName <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", RecordObj2.OverrideUOMSetRef_FullName)
                                    ' Add SQL string.

                                    last_name = last_name & ",OverrideUOMSetRef_FullName"
                                    last_value = last_value & ",@OverrideUOMSetRef_FullName"

                                End If
                                ' TotalAmount is parsed like the other decimals. A failure ends
                                ' this transaction's group lines, and the earlier groups and their
                                ' nested lines are rolled back.
                                If RecordObj2.TotalAmount <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(RecordObj2.TotalAmount, System.Globalization.CultureInfo.InvariantCulture))
                                    ' Add SQL string.

                                    last_name = last_name & ",TotalAmount"
                                    last_value = last_value & ",@TotalAmount"

                                End If

                                ' The fifteen custom fields follow the same plain-text rule as on
                                ' the other child rows.
                                If RecordObj2.CustomField1 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField1", RecordObj2.CustomField1)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField1"
                                    last_value = last_value & ",@CustomField1"

                                End If
                                If RecordObj2.CustomField2 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField2", RecordObj2.CustomField2)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField2"
                                    last_value = last_value & ",@CustomField2"

                                End If
                                If RecordObj2.CustomField3 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField3", RecordObj2.CustomField3)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField3"
                                    last_value = last_value & ",@CustomField3"

                                End If
                                If RecordObj2.CustomField4 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField4", RecordObj2.CustomField4)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField4"
                                    last_value = last_value & ",@CustomField4"

                                End If
                                If RecordObj2.CustomField5 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField5", RecordObj2.CustomField5)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField5"
                                    last_value = last_value & ",@CustomField5"

                                End If
                                If RecordObj2.CustomField6 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField6", RecordObj2.CustomField6)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField6"
                                    last_value = last_value & ",@CustomField6"

                                End If
                                If RecordObj2.CustomField7 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField7", RecordObj2.CustomField7)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField7"
                                    last_value = last_value & ",@CustomField7"

                                End If
                                If RecordObj2.CustomField8 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField8", RecordObj2.CustomField8)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField8"
                                    last_value = last_value & ",@CustomField8"

                                End If
                                If RecordObj2.CustomField9 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField9", RecordObj2.CustomField9)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField9"
                                    last_value = last_value & ",@CustomField9"

                                End If
                                If RecordObj2.CustomField10 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField10", RecordObj2.CustomField10)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField10"
                                    last_value = last_value & ",@CustomField10"

                                End If
                                If RecordObj2.CustomField11 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField11", RecordObj2.CustomField11)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField11"
                                    last_value = last_value & ",@CustomField11"

                                End If
                                If RecordObj2.CustomField12 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField12", RecordObj2.CustomField12)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField12"
                                    last_value = last_value & ",@CustomField12"

                                End If
                                If RecordObj2.CustomField13 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField13", RecordObj2.CustomField13)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField13"
                                    last_value = last_value & ",@CustomField13"

                                End If
                                If RecordObj2.CustomField14 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField14", RecordObj2.CustomField14)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField14"
                                    last_value = last_value & ",@CustomField14"

                                End If
                                If RecordObj2.CustomField15 <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@CustomField15", RecordObj2.CustomField15)
                                    ' Add SQL string.

                                    last_name = last_name & ",CustomField15"
                                    last_value = last_value & ",@CustomField15"

                                End If

                                ' PARENT_IDKEY on the group row comes from the group line object,
                                ' as for the other child rows.
                                If RecordObj2.PARENT_IDKEY <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", RecordObj2.PARENT_IDKEY)
                                    ' Add SQL string.

                                    last_name = last_name & ",PARENT_IDKEY"
                                    last_value = last_value & ",@PARENT_IDKEY"

                                End If

                                ' SeqNum uses the same CStr test and Integer.Parse rule, and a
                                ' failure rolls back this transaction's group work.
                                If CStr(RecordObj2.SeqNum) <> "" Then
                                    ' Format field.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(RecordObj2.SeqNum))
                                    ' Add SQL string.

                                    last_name = last_name & ",SeqNum"
                                    last_value = last_value & ",@SeqNum"

                                End If

                                ' Group rows are assembled as "INSERT INTO itemgrouplineret ( ...
                                ' ) VALUES ( ... )", with the columns and parameters in matching
                                ' order.
                                querestring &= last_name & " ) " & "VALUES ( " & last_value & " )"
                                ' Specify the SqlConnection that the SqlCommand uses.
                                .Connection = oConnSQL
                                ' Set the type of command.
                                .CommandType = CommandType.Text
                                ' Load the SqlCommand object with the SQL string.
                                .CommandText = querestring
                            End With
                            ' The group row is inserted before its nested lines. A failure in a
                            ' nested line rolls this group row back as well.
                            commandSQL.ExecuteNonQuery()
                            ' The group command is disposed before commandSQL is reused for the
                            ' nested lines.
                            commandSQL.Dispose()

                            ' Nested lines are cleared using the group line's TxnLineID rather
                            ' than the transaction's TxnID. This runs for every group line,
                            ' including one whose nested list is empty, and inside the transaction
                            ' begun above.
                            DeleteChildRecordFromDB("itemlineret", RecordObj2.TxnLineID)

                            ' Nested lines are written right after their group row, in list order.
                            ' This inner loop raises no RecordEvent and does not check gCancel, so
                            ' cancellation is only checked once per transaction, before its group
                            ' lines start.
                            For Each RecordObj3 As ItemLineRet In RecordObj2.itemLineRetList
                                'OK SET VARIABLE
                                last_name = ""
                                last_value = ""
                                ' Nested lines go into itemlineret, the same table as the
                                ' top-level item lines.
                                querestring = "INSERT INTO itemlineret ( "

                                commandSQL = New SqlCommand()
                                With commandSQL
                                    .Parameters.Clear()

                                    ' Every value comes from the nested line RecordObj3. Nothing
                                    ' from the group row RecordObj2 is copied into this insert.
                                    If RecordObj3.TxnLineID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@TxnLineID", RecordObj3.TxnLineID)
                                        ' Add SQL string.

                                        last_name = last_name & "TxnLineID"
                                        last_value = last_value & "@TxnLineID"

                                    End If
                                    If RecordObj3.ItemRef_ListID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@ItemRef_ListID", RecordObj3.ItemRef_ListID)
                                        ' Add SQL string.

                                        last_name = last_name & ",ItemRef_ListID"
                                        last_value = last_value & ",@ItemRef_ListID"

                                    End If
                                    If RecordObj3.ItemRef_FullName <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@ItemRef_FullName", RecordObj3.ItemRef_FullName)
                                        ' Add SQL string.

                                        last_name = last_name & ",ItemRef_FullName"
                                        last_value = last_value & ",@ItemRef_FullName"

                                    End If
                                    If RecordObj3.SalesRepRef_ListID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", RecordObj3.SalesRepRef_ListID)
                                        ' Add SQL string.

                                        last_name = last_name & ",SalesRepRef_ListID"
                                        last_value = last_value & ",@SalesRepRef_ListID"

                                    End If
                                    If RecordObj3.SalesRepRef_FullName <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", RecordObj3.SalesRepRef_FullName)
                                        ' Add SQL string.

                                        last_name = last_name & ",SalesRepRef_FullName"
                                        last_value = last_value & ",@SalesRepRef_FullName"

                                    End If
                                    If RecordObj3.InvSiteRef_ListID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", RecordObj3.InvSiteRef_ListID)
                                        ' Add SQL string.

                                        last_name = last_name & ",InvSiteRef_ListID"
                                        last_value = last_value & ",@InvSiteRef_ListID"

                                    End If
                                    If RecordObj3.InvSiteRef_FullName <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", RecordObj3.InvSiteRef_FullName)
                                        ' Add SQL string.

                                        last_name = last_name & ",InvSiteRef_FullName"
                                        last_value = last_value & ",@InvSiteRef_FullName"

                                    End If
                                    If RecordObj3.InvSiteLocRef_ListID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", RecordObj3.InvSiteLocRef_ListID)
                                        ' Add SQL string.

                                        last_name = last_name & ",InvSiteLocRef_ListID"
                                        last_value = last_value & ",@InvSiteLocRef_ListID"

                                    End If
                                    If RecordObj3.InvSiteLocRef_FullName <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", RecordObj3.InvSiteLocRef_FullName)
                                        ' Add SQL string.

                                        last_name = last_name & ",InvSiteLocRef_FullName"
                                        last_value = last_value & ",@InvSiteLocRef_FullName"

                                    End If
                                    If RecordObj3.SerialNumber <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@SerialNumber", RecordObj3.SerialNumber)
                                        ' Add SQL string.

                                        last_name = last_name & ",SerialNumber"
                                        last_value = last_value & ",@SerialNumber"

                                    End If
                                    If RecordObj3.LotNumber <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@LotNumber", RecordObj3.LotNumber)
                                        ' Add SQL string.

                                        last_name = last_name & ",LotNumber"
                                        last_value = last_value & ",@LotNumber"

                                    End If
                                    ' The nested description uses the [Desc] column with the
                                    ' @FooDesc parameter, the same as the top-level item lines.
                                    If RecordObj3.Desc <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@FooDesc", RecordObj3.Desc)
                                        ' Add SQL string.

                                        last_name = last_name & ",[Desc]"
                                        last_value = last_value & ",@FooDesc"

                                    End If
                                    ' Nested quantities, costs and amounts follow the same
                                    ' invariant decimal parsing as top-level item lines.
                                    If RecordObj3.Quantity <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(RecordObj3.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                        ' Add SQL string.

                                        last_name = last_name & ",Quantity"
                                        last_value = last_value & ",@Quantity"

                                    End If
                                    If RecordObj3.UnitOfMeasure <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@UnitOfMeasure", RecordObj3.UnitOfMeasure)
                                        ' Add SQL string.

                                        last_name = last_name & ",UnitOfMeasure"
                                        last_value = last_value & ",@UnitOfMeasure"

                                    End If
                                    If RecordObj3.OverrideUOMSetRef_ListID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", RecordObj3.OverrideUOMSetRef_ListID)
                                        ' Add SQL string.

                                        last_name = last_name & ",OverrideUOMSetRef_ListID"
                                        last_value = last_value & ",@OverrideUOMSetRef_ListID"

                                    End If
                                    If RecordObj3.OverrideUOMSetRef_FullName <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", RecordObj3.OverrideUOMSetRef_FullName)
                                        ' Add SQL string.

                                        last_name = last_name & ",OverrideUOMSetRef_FullName"
                                        last_value = last_value & ",@OverrideUOMSetRef_FullName"

                                    End If
                                    If RecordObj3.Cost <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(RecordObj3.Cost, System.Globalization.CultureInfo.InvariantCulture))
                                        ' Add SQL string.

                                        last_name = last_name & ",Cost"
                                        last_value = last_value & ",@Cost"

                                    End If
                                    If RecordObj3.Amount <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(RecordObj3.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                        ' Add SQL string.

                                        last_name = last_name & ",Amount"
                                        last_value = last_value & ",@Amount"

                                    End If
                                    If RecordObj3.CustomerRef_ListID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomerRef_ListID", RecordObj3.CustomerRef_ListID)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomerRef_ListID"
                                        last_value = last_value & ",@CustomerRef_ListID"

                                    End If
                                    If RecordObj3.CustomerRef_FullName <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomerRef_FullName", RecordObj3.CustomerRef_FullName)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomerRef_FullName"
                                        last_value = last_value & ",@CustomerRef_FullName"

                                    End If
                                    If RecordObj3.ClassRef_ListID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@ClassRef_ListID", RecordObj3.ClassRef_ListID)
                                        ' Add SQL string.

                                        last_name = last_name & ",ClassRef_ListID"
                                        last_value = last_value & ",@ClassRef_ListID"

                                    End If
                                    If RecordObj3.ClassRef_FullName <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@ClassRef_FullName", RecordObj3.ClassRef_FullName)
                                        ' Add SQL string.

                                        last_name = last_name & ",ClassRef_FullName"
                                        last_value = last_value & ",@ClassRef_FullName"

                                    End If
                                    If RecordObj3.SalesTaxCodeRef_ListID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", RecordObj3.SalesTaxCodeRef_ListID)
                                        ' Add SQL string.

                                        last_name = last_name & ",SalesTaxCodeRef_ListID"
                                        last_value = last_value & ",@SalesTaxCodeRef_ListID"

                                    End If
                                    If RecordObj3.SalesTaxCodeRef_FullName <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", RecordObj3.SalesTaxCodeRef_FullName)
                                        ' Add SQL string.

                                        last_name = last_name & ",SalesTaxCodeRef_FullName"
                                        last_value = last_value & ",@SalesTaxCodeRef_FullName"

                                    End If
                                    If RecordObj3.BillableStatus <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@BillableStatus", RecordObj3.BillableStatus)
                                        ' Add SQL string.

                                        last_name = last_name & ",BillableStatus"
                                        last_value = last_value & ",@BillableStatus"

                                    End If
                                    If RecordObj3.LinkedTxnID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@LinkedTxnID", RecordObj3.LinkedTxnID)
                                        ' Add SQL string.

                                        last_name = last_name & ",LinkedTxnID"
                                        last_value = last_value & ",@LinkedTxnID"

                                    End If
                                    If RecordObj3.LinkedTxnLineID <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@LinkedTxnLineID", RecordObj3.LinkedTxnLineID)
                                        ' Add SQL string.

                                        last_name = last_name & ",LinkedTxnLineID"
                                        last_value = last_value & ",@LinkedTxnLineID"

                                    End If
                                    If RecordObj3.CustomField1 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField1", RecordObj3.CustomField1)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField1"
                                        last_value = last_value & ",@CustomField1"

                                    End If
                                    If RecordObj3.CustomField2 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField2", RecordObj3.CustomField2)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField2"
                                        last_value = last_value & ",@CustomField2"

                                    End If
                                    If RecordObj3.CustomField3 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField3", RecordObj3.CustomField3)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField3"
                                        last_value = last_value & ",@CustomField3"

                                    End If
                                    If RecordObj3.CustomField4 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField4", RecordObj3.CustomField4)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField4"
                                        last_value = last_value & ",@CustomField4"

                                    End If
                                    If RecordObj3.CustomField5 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField5", RecordObj3.CustomField5)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField5"
                                        last_value = last_value & ",@CustomField5"

                                    End If
                                    If RecordObj3.CustomField6 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField6", RecordObj3.CustomField6)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField6"
                                        last_value = last_value & ",@CustomField6"

                                    End If
                                    If RecordObj3.CustomField7 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField7", RecordObj3.CustomField7)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField7"
                                        last_value = last_value & ",@CustomField7"

                                    End If
                                    If RecordObj3.CustomField8 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField8", RecordObj3.CustomField8)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField8"
                                        last_value = last_value & ",@CustomField8"

                                    End If
                                    If RecordObj3.CustomField9 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField9", RecordObj3.CustomField9)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField9"
                                        last_value = last_value & ",@CustomField9"

                                    End If
                                    If RecordObj3.CustomField10 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField10", RecordObj3.CustomField10)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField10"
                                        last_value = last_value & ",@CustomField10"

                                    End If
                                    If RecordObj3.CustomField11 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField11", RecordObj3.CustomField11)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField11"
                                        last_value = last_value & ",@CustomField11"

                                    End If
                                    If RecordObj3.CustomField12 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField12", RecordObj3.CustomField12)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField12"
                                        last_value = last_value & ",@CustomField12"

                                    End If
                                    If RecordObj3.CustomField13 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField13", RecordObj3.CustomField13)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField13"
                                        last_value = last_value & ",@CustomField13"

                                    End If
                                    If RecordObj3.CustomField14 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField14", RecordObj3.CustomField14)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField14"
                                        last_value = last_value & ",@CustomField14"

                                    End If
                                    If RecordObj3.CustomField15 <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@CustomField15", RecordObj3.CustomField15)
                                        ' Add SQL string.

                                        last_name = last_name & ",CustomField15"
                                        last_value = last_value & ",@CustomField15"

                                    End If

                                    ' PARENT_IDKEY on a nested line is read from the line itself.
                                    If RecordObj3.PARENT_IDKEY <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", RecordObj3.PARENT_IDKEY)
                                        ' Add SQL string.

                                        last_name = last_name & ",PARENT_IDKEY"
                                        last_value = last_value & ",@PARENT_IDKEY"

                                    End If

                                    ' GroupPARENT_IDKEY is taken from the nested line itself; the
                                    ' code does not set it from RecordObj2. It is omitted when
                                    ' empty.
                                    If RecordObj3.GroupPARENT_IDKEY <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", RecordObj3.GroupPARENT_IDKEY)
                                        ' Add SQL string.

                                        last_name = last_name & ",GroupPARENT_IDKEY"
                                        last_value = last_value & ",@GroupPARENT_IDKEY"

                                    End If

                                    ' SeqNum follows the same CStr test and whole-number parse as
                                    ' elsewhere.
                                    If CStr(RecordObj3.SeqNum) <> "" Then
                                        ' Format field.
                                        .Parameters.AddWithValue("@SeqNum", Integer.Parse(RecordObj3.SeqNum))
                                        ' Add SQL string.

                                        last_name = last_name & ",SeqNum"
                                        last_value = last_value & ",@SeqNum"

                                    End If

                                    ' Builds statements such as "INSERT INTO itemlineret (
                                    ' TxnLineID,ItemRef_ListID,Quantity,GroupPARENT_IDKEY ) VALUES
                                    ' ( @TxnLineID,@ItemRef_ListID,@Quantity,@GroupPARENT_IDKEY
                                    ' )".
                                    querestring &= last_name & " ) " & "VALUES ( " & last_value & " )"
                                    ' Specify the SqlConnection that the SqlCommand uses.
                                    .Connection = oConnSQL
                                    ' Set the type of command.
                                    .CommandType = CommandType.Text
                                    ' Load the SqlCommand object with the SQL string.
                                    .CommandText = querestring
                                End With
                                ' A failure here abandons the remaining nested lines and the
                                ' remaining group lines of this transaction. Earlier group rows
                                ' and nested lines are rolled back with the deletes.
                                commandSQL.ExecuteNonQuery()
                                ' Each nested command is disposed before the next nested line or
                                ' group line creates a new one.
                                commandSQL.Dispose()

                            Next

                        Next
                        ' The commit covers the group delete, every group row, every nested delete
                        ' and every nested line of this transaction. For 2 group lines with 3
                        ' nested lines each, that is 1 group delete call, 2 group inserts, 2
                        ' nested delete calls and 6 nested inserts.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' Disposes the group or nested command that was current when the failure
                        ' happened.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The rollback is requested before logging, and the pass then moves on to
                        ' the next transaction.
                        RollbackSQLServerTxn()
                        ' The log names the parent TxnID even when the failing statement was a
                        ' nested line. The statement text shows which table was being written.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & RecordObj.TxnID & ". " & querestring & " " & ex.Message, gMyName, False)
                        ' The error is reported against TableNameQB, like the other passes.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' A transaction with no group lines only has this group-row delete. No
                    ' itemlineret delete by group TxnLineID runs on this path. The call sits
                    ' outside any Try, so an exception here ends the method.
                    DeleteChildRecordFromDB("itemgrouplineret", RecordObj.TxnID)
                End If
            Next

        End If
        '#####################################################################

    End Sub


End Class
