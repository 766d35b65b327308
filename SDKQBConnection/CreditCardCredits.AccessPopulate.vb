Imports System.Collections.Generic
Imports System.Data.OleDb

Partial Public Class CreditCardCredits
#Region "Member Functions"

#Region "Database Functions"

    ''' <summary>
    ''' Writes each credit's header row to creditcardcredit, updating it when a row with its TxnID
    ''' exists and inserting it otherwise. It then rewrites the expense, item and item-group lines
    ''' when gSupportSubTablesPopulate is set. Every statement is built only from fields that hold
    ''' text, so a column whose value is empty is left out: an update keeps the stored value, and an
    ''' insert leaves the column to the table's default. No transaction is opened here, so rows
    ''' written before a failure or a cancel remain.
    ''' </summary>
    Private Sub AccessPopulate(_CreditCardCreditList As List(Of CreditCardCredit))
        ' sField first holds the text of the COUNT query and is later reused as the column list of
        ' each INSERT, so every insert path clears it before appending column names.
        Dim sField As String = ""
        ' sSql is shared by the header loop and all three line sections. Each Catch logs whatever
        ' text it holds when the failure happens, which may come from an earlier statement.
        Dim sSql As String = ""
        Dim sSubField As String = ""
        ' sSubValue collects the placeholder list that pairs with the column list in sField. It
        ' gets one placeholder per added parameter, in the same order.
        Dim sSubValue As String = ""
        ' oCount is set to 0 once for the whole call, not once per credit, so the INSERT path is
        ' taken until an existence check has run and found a row.
        Dim oCount As Object = 0
        ' This method never opens or closes oConnAccess, so the connection must already be open.
        ' On a closed connection each command throws into the Catch, and the loop moves on to the
        ' next credit.
        For Each item In _CreditCardCreditList
            ' Each credit has its own Try, so a failed lookup, conversion or statement is logged
            ' and the loop continues with the next credit.
            Try

                ' The status text is the same for every credit, so a handler sees it repeated once
                ' per credit. Raising an event that has no handler attached does nothing.
                RaiseEvent StatusEvent("Sending to database: CreditCardCredit")
                ' The record is counted before the cancel check and before any write, so the
                ' progress figure includes a record that is then cancelled or fails.
                gRecordSent += 1
                ' This method only increments gRecordSent and never resets it or gtotalRecord, so
                ' the pair reports whatever totals the caller left in place, plus this call's
                ' count.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Cancel is checked once per credit, at the top. A statement already running
                ' finishes first, and returning here skips the remaining credits and every line
                ' table.
                If gCancel Then
                    ' CancelEvent is raised before returning, so its handler runs while the
                    ' headers already written stay in creditcardcredit.
                    RaiseEvent CancelEvent()
                    ' Returning here also skips the gSupportSubTablesPopulate test and every line
                    ' section below, so a cancelled run writes no lines even for credits whose
                    ' headers were stored.
                    Exit Sub
                End If
                'check to see if row already exists
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The COUNT query runs when any of the three flags asks for it, and VB's Or
                    ' evaluates all three operands before deciding. When it does not run, the
                    ' oCount left from an earlier credit decides between UPDATE and INSERT.
                    sField = "SELECT COUNT(*) FROM creditcardcredit WHERE " & "TxnID = @TxnID"
                    ' commandAccess is not declared in this method, so one variable is shared by
                    ' every command built here. It is also what each Catch disposes.
                    commandAccess = New OleDbCommand(sField, oConnAccess)
                    ' If turns a Nothing TxnID into an empty string so the parameter always
                    ' carries a value. The later tests of the form <> "" are false for Nothing as
                    ' well, because VB string comparison treats Nothing as empty.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(item.TxnID, ""))
                    ' ExecuteScalar returns the count boxed as an Object. A TxnID stored on two
                    ' rows yields 2, which still chooses UPDATE, and the UPDATE's WHERE clause
                    ' then changes both rows.
                    oCount = commandAccess.ExecuteScalar()
                    ' The COUNT command is disposed right away, and the UPDATE or INSERT below is
                    ' built on a new command object.
                    commandAccess.Dispose()
                End If
                ' oCount is assigned only inside the check above and is never reset per record.
                ' When that check is skipped, this choice uses the value left by the last record
                ' that did run it, or 0 if none has, and 0 means INSERT. oCount is an Object, so
                ' the comparison is made late-bound on whatever ExecuteScalar returned.
                If oCount > 0 Then
                    ' The three fragments join to "UPDATE creditcardcredit Set " with exactly one
                    ' space after each word. The Replace that runs after the WHERE clause searches
                    ' for that exact text.
                    sSql = "UPDATE " & "creditcardcredit " & "Set "
                    ' The command is created with no connection and no text. Both are attached
                    ' only after every parameter and SQL fragment has been added.
                    commandAccess = New OleDbCommand()
                    ' OleDb binds parameters by position, not by name, so each AddWithValue must
                    ' come in the same order as its placeholder appears in sSql. For example, with
                    ' TimeCreated, Amount and TxnID set, the text is "UPDATE creditcardcredit Set
                    ' TimeCreated=@TimeCreated,Amount=@Amount,LSData=@LSData WHERE TxnID=@TxnID",
                    ' and the parameters go in as TimeCreated, Amount, LSData, TxnID. When moving
                    ' a block, move the parameter and its text fragment together.
                    With commandAccess
                        ' A newly created command has no parameters, so this Clear has nothing to
                        ' remove. It only guards the positional order if the command is ever
                        ' reused.
                        .Parameters.Clear()

                        ' This is the only SET clause written without a leading comma. Every later
                        ' clause begins with one, so this clause has to stay first in the list.
                        If item.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. If any
                            ' conversion in this block throws, the statement is never run and the
                            ' Catch below logs the credit, so a single bad field costs the whole
                            ' row.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(item.TimeCreated))
                            sSql = sSql & "TimeCreated=@TimeCreated"
                        End If

                        If item.TimeModified <> "" Then
                            ' TimeModified is parsed the same way as TimeCreated, so both time
                            ' stamps follow the current culture's date format. Text that fails to
                            ' parse costs the whole row.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(item.TimeModified))
                            sSql = sSql & ",TimeModified=@TimeModified"
                        End If

                        If item.EditSequence <> "" Then
                            ' EditSequence is passed on as the text it arrived as, with no parsing
                            ' or length check.
                            .Parameters.AddWithValue("@EditSequence", item.EditSequence)
                            sSql = sSql & ",EditSequence=@EditSequence"
                        End If

                        If item.TxnNumber <> "" Then
                            ' Int32.Parse throws on text that is not a whole number or that lies
                            ' outside -2147483648 to 2147483647; "2147483648", for example,
                            ' overflows.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(item.TxnNumber))
                            sSql = sSql & ",TxnNumber=@TxnNumber"
                        End If

                        If item.AccountRef_ListID <> "" Then
                            ' The ListID and the FullName of each reference are tested separately.
                            ' An update can therefore change one half of a pair and keep the
                            ' stored value of the other half.
                            .Parameters.AddWithValue("@AccountRef_ListID", item.AccountRef_ListID)
                            sSql = sSql & ",AccountRef_ListID=@AccountRef_ListID"
                        End If

                        If item.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", item.AccountRef_FullName)
                            sSql = sSql & ",AccountRef_FullName=@AccountRef_FullName"
                        End If

                        If item.PayeeEntityRef_ListID <> "" Then
                            ' PayeeEntityRef follows the same rule as AccountRef: each half is
                            ' written only when it has text, so a payee name can be updated
                            ' without its ID.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", item.PayeeEntityRef_ListID)
                            sSql = sSql & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If

                        If item.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", item.PayeeEntityRef_FullName)
                            sSql = sSql & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If

                        If item.TxnDate <> "" Then
                            ' TxnDate uses the current culture like the time stamps. Text with no
                            ' time part becomes midnight of that day.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(item.TxnDate))
                            sSql = sSql & ",TxnDate=@TxnDate"
                        End If

                        If item.Amount <> "" Then
                            ' Convert.ToDecimal reads the text with the invariant culture's decimal
                            ' and group separators.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(item.Amount, System.Globalization.CultureInfo.InvariantCulture))
                            sSql = sSql & ",Amount=@Amount"
                        End If

                        If item.CurrencyRef_ListID <> "" Then
                            ' The currency reference is stored as plain text. Nothing here ties it
                            ' to ExchangeRate or AmountInHomeCurrency, or checks that they agree.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", item.CurrencyRef_ListID)
                            sSql = sSql & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If item.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", item.CurrencyRef_FullName)
                            sSql = sSql & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If item.ExchangeRate <> "" Then
                            ' Under the invariant culture the comma is a group separator and the
                            ' point is the decimal mark. So "1.25" becomes 1.25, while "1,25" is
                            ' read as 125 rather than one and a quarter.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(item.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
                            sSql = sSql & ",ExchangeRate=@ExchangeRate"
                        End If

                        If item.AmountInHomeCurrency <> "" Then
                            ' AmountInHomeCurrency is stored as given. Nothing here derives it
                            ' from Amount and ExchangeRate, so a credit with Amount "10" and
                            ' ExchangeRate "2" keeps whatever home amount it carried.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(item.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
                            sSql = sSql & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        If item.RefNumber <> "" Then
                            ' RefNumber is sent as a string parameter, exactly as held, with no
                            ' trimming.
                            .Parameters.AddWithValue("@RefNumber", item.RefNumber)
                            sSql = sSql & ",RefNumber=@RefNumber"
                        End If

                        If item.Memo <> "" Then
                            ' Memo is bracketed because it is a reserved word in Access SQL. The
                            ' parameter name only labels the value, since binding is by position.
                            .Parameters.AddWithValue("@FooMemo", item.Memo)
                            sSql = sSql & ",[Memo]=@FooMemo"
                        End If

                        If item.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", ignoring case and
                            ' surrounding white space; values such as "1" or "Y" throw.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(item.IsTaxIncluded))
                            sSql = sSql & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        If item.SalesTaxCodeRef_ListID <> "" Then
                            ' The sales tax code reference pair uses the same independent tests as
                            ' the other references.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", item.SalesTaxCodeRef_ListID)
                            sSql = sSql & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If item.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", item.SalesTaxCodeRef_FullName)
                            sSql = sSql & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        If item.ExternalGUID <> "" Then
                            ' ExternalGUID is passed as text and not converted to a Guid, so its
                            ' format is not checked before the statement runs.
                            .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                            sSql = sSql & ",ExternalGUID=@ExternalGUID"
                        End If

                        'LSData
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is written as an empty string on every update, whatever it held
                        ' before; the insert branch never sets it. Its parameter is added between
                        ' ExternalGUID and UserData, matching where its text lands in the SET
                        ' list.
                        sSql = sSql & ",LSData=@LSData"

                        'UserData
                        If item.UserData <> "" Then
                            ' UserData is written only when it has text, so an update with an
                            ' empty UserData keeps the stored value. LSData, by contrast, is
                            ' overwritten on every update.
                            .Parameters.AddWithValue("@UserData", item.UserData)
                            sSql = sSql & ",UserData=@UserData"
                        End If

                        ' @TxnID is added after every SET value because its placeholder sits in
                        ' the WHERE clause, which ends the statement.
                        .Parameters.AddWithValue("@TxnID", If(item.TxnID, ""))
                        ' The WHERE clause is appended after every SET fragment. Its text
                        ' therefore comes last, matching the parameter list that ends with @TxnID.
                        sSql = sSql & " WHERE TxnID=@TxnID"
                        ' When TimeCreated is empty, the first SET fragment starts with a comma,
                        ' as in "UPDATE creditcardcredit Set ,TimeModified=@TimeModified,...".
                        ' Replace drops that comma. When TimeCreated is set, the search text is
                        ' absent and Replace changes nothing. Because LSData is always added, the
                        ' SET list is never empty.
                        sSql = sSql.Replace("UPDATE creditcardcredit Set ,", "UPDATE creditcardcredit Set ")

                        ' The connection, command type and text are attached only now, once the
                        ' statement text and the parameter list are complete and in step.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSql

                    End With
                    ' A parameter the column cannot accept makes the statement throw into the
                    ' Catch before the update counter moves.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' The counter goes up once per statement that completes, whatever row count
                    ' ExecuteNonQuery reports. A statement that throws is never counted.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    ' When the existence check ran, sField still holds the COUNT query text, so it
                    ' is cleared before it becomes the column list.
                    sField = ""
                    ' sSubValue is cleared so that placeholders from the previous credit's insert
                    ' are not carried into this one.
                    sSubValue = ""
                    ' The statement starts as "INSERT INTO creditcardcredit ( " and is completed
                    ' only after every field has been tested.
                    sSql = "INSERT INTO " & "creditcardcredit" & " ( "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the only column written without a leading comma, so it has to
                        ' stay first in both the column list and the value list.
                        If item.TxnID <> "" Then
                            ' Unlike the UPDATE, the key is added here only when TxnID holds text,
                            ' so no If(..., "") guard is needed on the value.
                            .Parameters.AddWithValue("@TxnID", item.TxnID)
                            sField = sField & "TxnID"
                            sSubValue = sSubValue & "@TxnID"
                        End If

                        If item.TimeCreated <> "" Then
                            ' The insert converts time stamps with the current culture, as the
                            ' update does, so the same text gives the same stored value in both
                            ' branches.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(item.TimeCreated))
                            sField = sField & ",TimeCreated"
                            sSubValue = sSubValue & ",@TimeCreated"
                        End If

                        If item.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(item.TimeModified))
                            sField = sField & ",TimeModified"

                            sSubValue = sSubValue & ",@TimeModified"
                        End If

                        If item.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", item.EditSequence)
                            sField = sField & ",EditSequence"

                            sSubValue = sSubValue & ",@EditSequence"
                        End If

                        If item.TxnNumber <> "" Then
                            ' TxnNumber is parsed before any SQL runs. A value outside the Int32
                            ' range throws here, and the insert for this credit never executes.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(item.TxnNumber))
                            sField = sField & ",TxnNumber"

                            sSubValue = sSubValue & ",@TxnNumber"
                        End If

                        If item.AccountRef_ListID <> "" Then
                            ' Reference pairs are again added independently, so an insert can
                            ' store a name without its ID, or an ID without its name.
                            .Parameters.AddWithValue("@AccountRef_ListID", item.AccountRef_ListID)
                            sField = sField & ",AccountRef_ListID"

                            sSubValue = sSubValue & ",@AccountRef_ListID"
                        End If

                        If item.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", item.AccountRef_FullName)
                            sField = sField & ",AccountRef_FullName"

                            sSubValue = sSubValue & ",@AccountRef_FullName"
                        End If

                        If item.PayeeEntityRef_ListID <> "" Then
                            ' The payee reference is stored as text, with no lookup against any
                            ' other table.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", item.PayeeEntityRef_ListID)
                            sField = sField & ",PayeeEntityRef_ListID"

                            sSubValue = sSubValue & ",@PayeeEntityRef_ListID"
                        End If

                        If item.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", item.PayeeEntityRef_FullName)
                            sField = sField & ",PayeeEntityRef_FullName"

                            sSubValue = sSubValue & ",@PayeeEntityRef_FullName"
                        End If

                        If item.TxnDate <> "" Then
                            ' TxnDate gets the same current-culture parse as in the update branch.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(item.TxnDate))
                            sField = sField & ",TxnDate"

                            sSubValue = sSubValue & ",@TxnDate"
                        End If

                        If item.Amount <> "" Then
                            ' With the invariant culture, "1234.56" and "1,234.56" both parse to
                            ' 1234.56, since the comma is read as a group separator.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(item.Amount, System.Globalization.CultureInfo.InvariantCulture))
                            sField = sField & ",Amount"

                            sSubValue = sSubValue & ",@Amount"
                        End If

                        If item.CurrencyRef_ListID <> "" Then
                            ' The currency ListID and FullName are written only when each has
                            ' text, as in the update.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", item.CurrencyRef_ListID)
                            sField = sField & ",CurrencyRef_ListID"

                            sSubValue = sSubValue & ",@CurrencyRef_ListID"
                        End If

                        If item.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", item.CurrencyRef_FullName)
                            sField = sField & ",CurrencyRef_FullName"

                            sSubValue = sSubValue & ",@CurrencyRef_FullName"
                        End If

                        If item.ExchangeRate <> "" Then
                            ' ExchangeRate uses the same invariant-culture parse as the update, so
                            ' a comma in the text is taken as a group separator here too.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(item.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
                            sField = sField & ",ExchangeRate"

                            sSubValue = sSubValue & ",@ExchangeRate"
                        End If

                        If item.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(item.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
                            sField = sField & ",AmountInHomeCurrency"

                            sSubValue = sSubValue & ",@AmountInHomeCurrency"
                        End If

                        If item.RefNumber <> "" Then
                            ' RefNumber is inserted as text exactly as held.
                            .Parameters.AddWithValue("@RefNumber", item.RefNumber)
                            sField = sField & ",RefNumber"

                            sSubValue = sSubValue & ",@RefNumber"
                        End If

                        If item.Memo <> "" Then
                            ' The column is written as [Memo] and its value is bound through the
                            ' @FooMemo placeholder at this position in the list.
                            .Parameters.AddWithValue("@FooMemo", item.Memo)
                            sField = sField & ",[Memo]"

                            sSubValue = sSubValue & ",@FooMemo"
                        End If

                        If item.IsTaxIncluded <> "" Then
                            ' The Convert.ToBoolean rule from the update branch applies here as
                            ' well, so a single flag text it rejects stops the whole insert for
                            ' this credit.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(item.IsTaxIncluded))
                            sField = sField & ",IsTaxIncluded"

                            sSubValue = sSubValue & ",@IsTaxIncluded"
                        End If

                        If item.SalesTaxCodeRef_ListID <> "" Then
                            ' The sales tax code pair is added half by half, as elsewhere.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", item.SalesTaxCodeRef_ListID)
                            sField = sField & ",SalesTaxCodeRef_ListID"

                            sSubValue = sSubValue & ",@SalesTaxCodeRef_ListID"
                        End If

                        If item.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", item.SalesTaxCodeRef_FullName)
                            sField = sField & ",SalesTaxCodeRef_FullName"

                            sSubValue = sSubValue & ",@SalesTaxCodeRef_FullName"
                        End If

                        If item.ExternalGUID <> "" Then
                            ' ExternalGUID is stored as the text it holds.
                            .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                            sField = sField & ",ExternalGUID"

                            sSubValue = sSubValue & ",@ExternalGUID"
                        End If

                        'UserData
                        If item.UserData <> "" Then
                            ' When UserData is present, it is the last column and the last
                            ' placeholder. It has to stay after ExternalGUID in both lists and in
                            ' the parameter order.
                            .Parameters.AddWithValue("@UserData", item.UserData)
                            sField = sField & ",UserData"

                            sSubValue = sSubValue & ",@UserData"
                        End If

                        ' The column list and the placeholder list grow in step with the
                        ' parameters. For example, with TxnID and Amount set, the text is "INSERT
                        ' INTO creditcardcredit ( TxnID,Amount ) VALUES ( @TxnID,@Amount )", and
                        ' the parameters are TxnID, then Amount.
                        sSql = sSql & sField & " ) VALUES ( " & sSubValue & " )"

                        ' As in the update branch, the command receives its connection and
                        ' finished text only once building is done.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSql

                    End With
                    ' Each insert runs as its own statement. An error raised by the database for
                    ' the key or a column type throws here into the Catch.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after ExecuteNonQuery returns, so a failed insert is not
                    ' counted.
                    GlobalVariable.gRowsAdded += 1
                End If

            Catch ex As Exception
                ' commandAccess may still hold a command that was already disposed, and calling
                ' Dispose again on it is allowed.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' sSql holds whatever had been built when the error was raised. That is a partial
                ' UPDATE if a conversion failed mid-build, just "INSERT INTO creditcardcredit ( "
                ' if an insert failed before its text was finished, or the previous record's
                ' statement if the COUNT query itself failed. Read the logged SQL with that in
                ' mind.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & item.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                ' Besides the log line, the failure goes to NewError with the credit's TxnID. The
                ' line sections below pass an empty value in that position instead.
                NewError(TableNameQB, "Populating Access", ex.Message, item.TxnID, Nothing)
            End Try
        Next
        'SubTables:ExpenseLineRet, ItemGroupLineRet, ItemLineRet
        If gSupportSubTablesPopulate = False Then Exit Sub
        ' The line tables are written only after every header has been processed, and only when
        ' gSupportSubTablesPopulate is set. A cancel during the header loop therefore means no
        ' lines at all. Lines are written even for a credit whose header failed above, since
        ' nothing here records which headers succeeded.
        For Each item In _CreditCardCreditList
            ' A credit with no expense lines skips this block, and the Else below only deletes
            ' the rows already stored for it in expenselineret.
            If item.expenseLineRetList.Count > 0 Then
                ' Each credit's expense section has its own Try, so a failure in one credit's
                ' lines does not stop the next credit's lines from being written.
                Try
                    ' Cancel here is checked once per credit, before its delete. Once a credit's
                    ' lines have started, they are all written unless one fails.
                    If gCancel Then
                        ' As in the header loop, a cancel raises CancelEvent and returns, which
                        ' also skips the item-line and group sections entirely.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' The delete comes before any insert for this credit, so the lines end up as
                    ' they are in the list instead of being added to what the table held.
                    DeleteChildRecordFromDB("expenselineret", item.TxnID)

                    ' The status text is raised once for each credit that has expense lines, not
                    ' once per line.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' The counters are declared inside the Try, so each credit starts again at 0.
                    Dim iCount As Long = 0
                    ' iTotalCount is this credit's number of expense lines and is used only for
                    ' the progress event.
                    Dim iTotalCount As Long = item.expenseLineRetList.Count
                    ' Lines are written in list order, one INSERT and one command per line.
                    For Each subitem In item.expenseLineRetList
                        ' Progress here counts lines within one credit, starting at 1 for each
                        ' credit, rather than using the run-wide gRecordSent and gtotalRecord. A
                        ' credit with three lines raises (1,3), (2,3) and (3,3).
                        iCount += 1
                        RaiseEvent RecordEvent(iCount, iTotalCount)

                        ' Both lists are cleared for every line, so no columns carry over from the
                        ' previous line or from the header insert.
                        sField = ""
                        sSubValue = ""
                        ' The leading empty string adds nothing, and the text starts as "INSERT
                        ' INTO expenselineret ( ".
                        sSql = "" & "INSERT INTO " & "expenselineret" & " ( "
                        commandAccess = New OleDbCommand()
                        With commandAccess
                            .Parameters.Clear()
                            ' TxnLineID is the only column without a leading comma, so it must
                            ' stay first, and its parameter must be added first.
                            If subitem.TxnLineID <> "" Then
                                ' TxnLineID is passed as the text it holds, with no conversion.
                                .Parameters.AddWithValue("@TxnLineID", subitem.TxnLineID)
                                sField = sField & "TxnLineID"
                                sSubValue = sSubValue & "@TxnLineID"
                            End If

                            If subitem.AccountRef_ListID <> "" Then
                                ' The line's account reference pair is written half by half, like
                                ' the header's.
                                .Parameters.AddWithValue("@AccountRef_ListID", subitem.AccountRef_ListID)
                                sField = sField & ",AccountRef_ListID"

                                sSubValue = sSubValue & ",@AccountRef_ListID"
                            End If

                            If subitem.AccountRef_FullName <> "" Then
                                .Parameters.AddWithValue("@AccountRef_FullName", subitem.AccountRef_FullName)
                                sField = sField & ",AccountRef_FullName"

                                sSubValue = sSubValue & ",@AccountRef_FullName"
                            End If

                            If subitem.Amount <> "" Then
                                ' Amount uses the invariant culture, and a leading sign is
                                ' accepted, so "-10.00" parses to -10.00.
                                .Parameters.AddWithValue("@Amount", Convert.ToDecimal(subitem.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                sField = sField & ",Amount"

                                sSubValue = sSubValue & ",@Amount"
                            End If

                            ' Memo is bracketed as in the header table; the parameter is bound by
                            ' position.
                            If subitem.Memo <> "" Then
                                .Parameters.AddWithValue("@FooMemo", subitem.Memo)
                                sField = sField & ",[Memo]"

                                sSubValue = sSubValue & ",@FooMemo"
                            End If

                            If subitem.CustomerRef_ListID <> "" Then
                                ' The customer reference pair is added only where each half has
                                ' text.
                                .Parameters.AddWithValue("@CustomerRef_ListID", subitem.CustomerRef_ListID)
                                sField = sField & ",CustomerRef_ListID"

                                sSubValue = sSubValue & ",@CustomerRef_ListID"
                            End If

                            If subitem.CustomerRef_FullName <> "" Then
                                .Parameters.AddWithValue("@CustomerRef_FullName", subitem.CustomerRef_FullName)
                                sField = sField & ",CustomerRef_FullName"

                                sSubValue = sSubValue & ",@CustomerRef_FullName"
                            End If

                            If subitem.ClassRef_ListID <> "" Then
                                ' The class reference pair follows the same independent tests.
                                .Parameters.AddWithValue("@ClassRef_ListID", subitem.ClassRef_ListID)
                                sField = sField & ",ClassRef_ListID"

                                sSubValue = sSubValue & ",@ClassRef_ListID"
                            End If

                            If subitem.ClassRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ClassRef_FullName", subitem.ClassRef_FullName)
                                sField = sField & ",ClassRef_FullName"

                                sSubValue = sSubValue & ",@ClassRef_FullName"
                            End If

                            If subitem.SalesTaxCodeRef_ListID <> "" Then
                                ' The line's sales tax code pair is handled like the header's.
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", subitem.SalesTaxCodeRef_ListID)
                                sField = sField & ",SalesTaxCodeRef_ListID"

                                sSubValue = sSubValue & ",@SalesTaxCodeRef_ListID"
                            End If

                            If subitem.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", subitem.SalesTaxCodeRef_FullName)
                                sField = sField & ",SalesTaxCodeRef_FullName"

                                sSubValue = sSubValue & ",@SalesTaxCodeRef_FullName"
                            End If

                            If subitem.BillableStatus <> "" Then
                                ' BillableStatus is stored as text. It is not checked here against
                                ' any list of allowed values.
                                .Parameters.AddWithValue("@BillableStatus", subitem.BillableStatus)
                                sField = sField & ",BillableStatus"

                                sSubValue = sSubValue & ",@BillableStatus"
                            End If

                            If subitem.SalesRepRef_ListID <> "" Then
                                ' The sales rep reference pair is written half by half.
                                .Parameters.AddWithValue("@SalesRepRef_ListID", subitem.SalesRepRef_ListID)
                                sField = sField & ",SalesRepRef_ListID"

                                sSubValue = sSubValue & ",@SalesRepRef_ListID"
                            End If

                            If subitem.SalesRepRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesRepRef_FullName", subitem.SalesRepRef_FullName)
                                sField = sField & ",SalesRepRef_FullName"

                                sSubValue = sSubValue & ",@SalesRepRef_FullName"
                            End If

                            If subitem.CustomField1 <> "" Then
                                ' The fifteen custom fields are tested one by one, so gaps are
                                ' allowed. A line with only TxnLineID and CustomField3 set inserts
                                ' "( TxnLineID,CustomField3 ) VALUES ( @TxnLineID,@CustomField3
                                ' )".
                                .Parameters.AddWithValue("@CustomField1", subitem.CustomField1)
                                sField = sField & ",CustomField1"

                                sSubValue = sSubValue & ",@CustomField1"
                            End If

                            If subitem.CustomField2 <> "" Then
                                .Parameters.AddWithValue("@CustomField2", subitem.CustomField2)
                                sField = sField & ",CustomField2"

                                sSubValue = sSubValue & ",@CustomField2"
                            End If

                            If subitem.CustomField3 <> "" Then
                                .Parameters.AddWithValue("@CustomField3", subitem.CustomField3)
                                sField = sField & ",CustomField3"

                                sSubValue = sSubValue & ",@CustomField3"
                            End If

                            If subitem.CustomField4 <> "" Then
                                .Parameters.AddWithValue("@CustomField4", subitem.CustomField4)
                                sField = sField & ",CustomField4"

                                sSubValue = sSubValue & ",@CustomField4"
                            End If

                            If subitem.CustomField5 <> "" Then
                                .Parameters.AddWithValue("@CustomField5", subitem.CustomField5)
                                sField = sField & ",CustomField5"

                                sSubValue = sSubValue & ",@CustomField5"
                            End If

                            If subitem.CustomField6 <> "" Then
                                .Parameters.AddWithValue("@CustomField6", subitem.CustomField6)
                                sField = sField & ",CustomField6"

                                sSubValue = sSubValue & ",@CustomField6"
                            End If

                            If subitem.CustomField7 <> "" Then
                                .Parameters.AddWithValue("@CustomField7", subitem.CustomField7)
                                sField = sField & ",CustomField7"

                                sSubValue = sSubValue & ",@CustomField7"
                            End If

                            If subitem.CustomField8 <> "" Then
                                .Parameters.AddWithValue("@CustomField8", subitem.CustomField8)
                                sField = sField & ",CustomField8"

                                sSubValue = sSubValue & ",@CustomField8"
                            End If

                            If subitem.CustomField9 <> "" Then
                                .Parameters.AddWithValue("@CustomField9", subitem.CustomField9)
                                sField = sField & ",CustomField9"

                                sSubValue = sSubValue & ",@CustomField9"
                            End If

                            If subitem.CustomField10 <> "" Then
                                .Parameters.AddWithValue("@CustomField10", subitem.CustomField10)
                                sField = sField & ",CustomField10"

                                sSubValue = sSubValue & ",@CustomField10"
                            End If

                            If subitem.CustomField11 <> "" Then
                                .Parameters.AddWithValue("@CustomField11", subitem.CustomField11)
                                sField = sField & ",CustomField11"

                                sSubValue = sSubValue & ",@CustomField11"
                            End If

                            If subitem.CustomField12 <> "" Then
                                .Parameters.AddWithValue("@CustomField12", subitem.CustomField12)
                                sField = sField & ",CustomField12"

                                sSubValue = sSubValue & ",@CustomField12"
                            End If

                            If subitem.CustomField13 <> "" Then
                                .Parameters.AddWithValue("@CustomField13", subitem.CustomField13)
                                sField = sField & ",CustomField13"

                                sSubValue = sSubValue & ",@CustomField13"
                            End If

                            If subitem.CustomField14 <> "" Then
                                .Parameters.AddWithValue("@CustomField14", subitem.CustomField14)
                                sField = sField & ",CustomField14"

                                sSubValue = sSubValue & ",@CustomField14"
                            End If

                            If subitem.CustomField15 <> "" Then
                                ' To add a column, add a block like these one: the parameter, the
                                ' column name and the placeholder go in together, at the same
                                ' position in all three.
                                .Parameters.AddWithValue("@CustomField15", subitem.CustomField15)
                                sField = sField & ",CustomField15"

                                sSubValue = sSubValue & ",@CustomField15"
                            End If

                            If subitem.PARENT_IDKEY <> "" Then
                                ' PARENT_IDKEY is taken from the line as it stands. This method
                                ' does not fill it from the credit's TxnID, so the stored link is
                                ' whatever the line already carries.
                                .Parameters.AddWithValue("@PARENT_IDKEY", subitem.PARENT_IDKEY)
                                sField = sField & ",PARENT_IDKEY"

                                sSubValue = sSubValue & ",@PARENT_IDKEY"
                            End If

                            ' CStr lets this test work whatever type SeqNum has. Int32.Parse then
                            ' needs a whole number in the Int32 range, or this line and the rest
                            ' of the credit's lines are not written.
                            If CStr(subitem.SeqNum) <> "" Then
                                .Parameters.AddWithValue("@SeqNum", Int32.Parse(subitem.SeqNum))
                                sField = sField & ",SeqNum"

                                sSubValue = sSubValue & ",@SeqNum"
                            End If

                            ' The same pattern as the header insert: the column and placeholder
                            ' lists must keep the order in which the parameters were added.
                            sSql = sSql & sField & " ) VALUES ( " & sSubValue & " )"

                            ' The command gets its connection and text only after all fields are
                            ' in place.
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = sSql

                        End With
                        ' The command is run and disposed before the next line's command is
                        ' created, so only one command exists at a time.
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                    Next
                Catch ex As Exception
                    ' The failed command is disposed here, since the Dispose after ExecuteNonQuery
                    ' was never reached.
                    If commandAccess IsNot Nothing Then commandAccess.Dispose()
                    ' A failure on any line ends this credit's expense lines. The delete and the
                    ' lines inserted before the failure stay, later lines are not written, and the
                    ' loop moves on to the next credit. NewError gets an empty TxnID here; only
                    ' the log text carries it.
                    glog.LogEntry(gError, "Error Populating Access db. TxnID:" & item.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                End Try
            Else
                ' This delete sits outside any Try, so an exception from it ends the whole method
                ' and the remaining credits and sections are not processed. No cancel check comes
                ' before it.
                DeleteChildRecordFromDB("expenselineret", item.TxnID)
            End If
        Next
        'ItemLineRet
        For Each item In _CreditCardCreditList
            ' A credit with no item lines likewise gets only the delete in the Else below, so its
            ' stored itemlineret rows are removed.
            If item.itemLineRetList.Count > 0 Then
                ' The item-line section has the same structure as the expense section, with one
                ' Try per credit.
                Try
                    ' A cancel here returns before the group section runs.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Keyed by the credit's TxnID. The nested item lines written in the group
                    ' section below are deleted by group line instead.
                    DeleteChildRecordFromDB("itemlineret", item.TxnID)

                    ' The status text is raised once for each credit that has item lines.
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim iCount As Long = 0
                    ' The total is this credit's item-line count and does not include the nested
                    ' lines of its groups.
                    Dim iTotalCount As Long = item.itemLineRetList.Count
                    ' Top-level item lines are written in list order, one command each.
                    For Each subitem In item.itemLineRetList
                        iCount += 1
                        ' Progress restarts at 1 for each credit, as for expense lines.
                        RaiseEvent RecordEvent(iCount, iTotalCount)

                        sField = ""
                        sSubValue = ""
                        ' The fragments join to "INSERT INTO itemlineret ( ", which is the same
                        ' start the nested group lines use later.
                        sSql = "INSERT INTO " & "itemlineret " & "( "
                        commandAccess = New OleDbCommand()
                        With commandAccess
                            .Parameters.Clear()

                            ' TxnLineID must stay first, since every later column begins with a
                            ' comma.
                            If subitem.TxnLineID <> "" Then
                                ' The line key goes first in both lists and in the parameters.
                                .Parameters.AddWithValue("@TxnLineID", subitem.TxnLineID)
                                sField = sField & "TxnLineID"
                                sSubValue = sSubValue & "@TxnLineID"
                            End If

                            If subitem.ItemRef_ListID <> "" Then
                                ' The item reference pair is added half by half.
                                .Parameters.AddWithValue("@ItemRef_ListID", subitem.ItemRef_ListID)
                                sField = sField & ",ItemRef_ListID"

                                sSubValue = sSubValue & ",@ItemRef_ListID"
                            End If

                            If subitem.ItemRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemRef_FullName", subitem.ItemRef_FullName)
                                sField = sField & ",ItemRef_FullName"

                                sSubValue = sSubValue & ",@ItemRef_FullName"
                            End If

                            If subitem.SalesRepRef_ListID <> "" Then
                                ' The sales rep reference pair is written only where each half has
                                ' text.
                                .Parameters.AddWithValue("@SalesRepRef_ListID", subitem.SalesRepRef_ListID)
                                sField = sField & ",SalesRepRef_ListID"

                                sSubValue = sSubValue & ",@SalesRepRef_ListID"
                            End If

                            If subitem.SalesRepRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesRepRef_FullName", subitem.SalesRepRef_FullName)
                                sField = sField & ",SalesRepRef_FullName"

                                sSubValue = sSubValue & ",@SalesRepRef_FullName"
                            End If

                            If subitem.InvSiteRef_ListID <> "" Then
                                ' InvSiteRef and InvSiteLocRef are separate pairs, and each half
                                ' is written only when it is set.
                                .Parameters.AddWithValue("@InvSiteRef_ListID", subitem.InvSiteRef_ListID)
                                sField = sField & ",InvSiteRef_ListID"

                                sSubValue = sSubValue & ",@InvSiteRef_ListID"
                            End If

                            If subitem.InvSiteRef_FullName <> "" Then
                                .Parameters.AddWithValue("@InvSiteRef_FullName", subitem.InvSiteRef_FullName)
                                sField = sField & ",InvSiteRef_FullName"

                                sSubValue = sSubValue & ",@InvSiteRef_FullName"
                            End If

                            If subitem.InvSiteLocRef_ListID <> "" Then
                                .Parameters.AddWithValue("@InvSiteLocRef_ListID", subitem.InvSiteLocRef_ListID)
                                sField = sField & ",InvSiteLocRef_ListID"

                                sSubValue = sSubValue & ",@InvSiteLocRef_ListID"
                            End If

                            If subitem.InvSiteLocRef_FullName <> "" Then
                                .Parameters.AddWithValue("@InvSiteLocRef_FullName", subitem.InvSiteLocRef_FullName)
                                sField = sField & ",InvSiteLocRef_FullName"

                                sSubValue = sSubValue & ",@InvSiteLocRef_FullName"
                            End If

                            If subitem.SerialNumber <> "" Then
                                ' SerialNumber and LotNumber are plain text. Both may be written
                                ' on the same line, since nothing here makes them exclusive.
                                .Parameters.AddWithValue("@SerialNumber", subitem.SerialNumber)
                                sField = sField & ",SerialNumber"

                                sSubValue = sSubValue & ",@SerialNumber"
                            End If

                            If subitem.LotNumber <> "" Then
                                .Parameters.AddWithValue("@LotNumber", subitem.LotNumber)
                                sField = sField & ",LotNumber"

                                sSubValue = sSubValue & ",@LotNumber"
                            End If

                            ' Desc is bracketed because it is the SQL keyword for descending
                            ' order.
                            If subitem.Desc <> "" Then
                                ' The column is written as [Desc] and its value is bound through
                                ' the @FooDesc placeholder at this position.
                                .Parameters.AddWithValue("@FooDesc", subitem.Desc)
                                sField = sField & ",[Desc]"

                                sSubValue = sSubValue & ",@FooDesc"
                            End If

                            If subitem.Quantity <> "" Then
                                ' Quantity uses the invariant culture, so "2.5" gives 2.5, while
                                ' "2,5" gives 25 because the comma is read as a group separator.
                                .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(subitem.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                sField = sField & ",Quantity"

                                sSubValue = sSubValue & ",@Quantity"
                            End If

                            If subitem.UnitOfMeasure <> "" Then
                                ' UnitOfMeasure is stored as text, with no check against the
                                ' override unit set.
                                .Parameters.AddWithValue("@UnitOfMeasure", subitem.UnitOfMeasure)
                                sField = sField & ",UnitOfMeasure"

                                sSubValue = sSubValue & ",@UnitOfMeasure"
                            End If

                            If subitem.OverrideUOMSetRef_ListID <> "" Then
                                ' The override unit set reference pair follows the independent
                                ' half-by-half rule.
                                .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", subitem.OverrideUOMSetRef_ListID)
                                sField = sField & ",OverrideUOMSetRef_ListID"

                                sSubValue = sSubValue & ",@OverrideUOMSetRef_ListID"
                            End If

                            If subitem.OverrideUOMSetRef_FullName <> "" Then
                                .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", subitem.OverrideUOMSetRef_FullName)
                                sField = sField & ",OverrideUOMSetRef_FullName"

                                sSubValue = sSubValue & ",@OverrideUOMSetRef_FullName"
                            End If

                            If subitem.Cost <> "" Then
                                ' Cost and Amount are parsed separately, and nothing multiplies
                                ' Quantity by Cost. With Quantity "2" and Cost "1.50", the stored
                                ' Amount is whatever the line carries, or nothing.
                                .Parameters.AddWithValue("@Cost", Convert.ToDecimal(subitem.Cost, System.Globalization.CultureInfo.InvariantCulture))
                                sField = sField & ",Cost"

                                sSubValue = sSubValue & ",@Cost"
                            End If

                            If subitem.Amount <> "" Then
                                .Parameters.AddWithValue("@Amount", Convert.ToDecimal(subitem.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                sField = sField & ",Amount"

                                sSubValue = sSubValue & ",@Amount"
                            End If

                            If subitem.CustomerRef_ListID <> "" Then
                                ' The customer reference pair is added only where each half has
                                ' text.
                                .Parameters.AddWithValue("@CustomerRef_ListID", subitem.CustomerRef_ListID)
                                sField = sField & ",CustomerRef_ListID"

                                sSubValue = sSubValue & ",@CustomerRef_ListID"
                            End If

                            If subitem.CustomerRef_FullName <> "" Then
                                .Parameters.AddWithValue("@CustomerRef_FullName", subitem.CustomerRef_FullName)
                                sField = sField & ",CustomerRef_FullName"

                                sSubValue = sSubValue & ",@CustomerRef_FullName"
                            End If

                            If subitem.ClassRef_ListID <> "" Then
                                ' The class reference pair is handled the same way.
                                .Parameters.AddWithValue("@ClassRef_ListID", subitem.ClassRef_ListID)
                                sField = sField & ",ClassRef_ListID"

                                sSubValue = sSubValue & ",@ClassRef_ListID"
                            End If

                            If subitem.ClassRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ClassRef_FullName", subitem.ClassRef_FullName)
                                sField = sField & ",ClassRef_FullName"

                                sSubValue = sSubValue & ",@ClassRef_FullName"
                            End If

                            If subitem.SalesTaxCodeRef_ListID <> "" Then
                                ' The line's sales tax code pair is written half by half.
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", subitem.SalesTaxCodeRef_ListID)
                                sField = sField & ",SalesTaxCodeRef_ListID"

                                sSubValue = sSubValue & ",@SalesTaxCodeRef_ListID"
                            End If

                            If subitem.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", subitem.SalesTaxCodeRef_FullName)
                                sField = sField & ",SalesTaxCodeRef_FullName"

                                sSubValue = sSubValue & ",@SalesTaxCodeRef_FullName"
                            End If

                            If subitem.BillableStatus <> "" Then
                                ' BillableStatus is stored as the text it holds.
                                .Parameters.AddWithValue("@BillableStatus", subitem.BillableStatus)
                                sField = sField & ",BillableStatus"

                                sSubValue = sSubValue & ",@BillableStatus"
                            End If

                            If subitem.LinkedTxnID <> "" Then
                                ' LinkedTxnID and LinkedTxnLineID are written independently, so
                                ' one may be stored without the other.
                                .Parameters.AddWithValue("@LinkedTxnID", subitem.LinkedTxnID)
                                sField = sField & ",LinkedTxnID"

                                sSubValue = sSubValue & ",@LinkedTxnID"
                            End If

                            If subitem.LinkedTxnLineID <> "" Then
                                .Parameters.AddWithValue("@LinkedTxnLineID", subitem.LinkedTxnLineID)
                                sField = sField & ",LinkedTxnLineID"

                                sSubValue = sSubValue & ",@LinkedTxnLineID"
                            End If

                            If subitem.CustomField1 <> "" Then
                                ' The custom fields allow gaps, exactly as in the expense lines.
                                .Parameters.AddWithValue("@CustomField1", subitem.CustomField1)
                                sField = sField & ",CustomField1"

                                sSubValue = sSubValue & ",@CustomField1"
                            End If

                            If subitem.CustomField2 <> "" Then
                                .Parameters.AddWithValue("@CustomField2", subitem.CustomField2)
                                sField = sField & ",CustomField2"

                                sSubValue = sSubValue & ",@CustomField2"
                            End If

                            If subitem.CustomField3 <> "" Then
                                .Parameters.AddWithValue("@CustomField3", subitem.CustomField3)
                                sField = sField & ",CustomField3"

                                sSubValue = sSubValue & ",@CustomField3"
                            End If

                            If subitem.CustomField4 <> "" Then
                                .Parameters.AddWithValue("@CustomField4", subitem.CustomField4)
                                sField = sField & ",CustomField4"

                                sSubValue = sSubValue & ",@CustomField4"
                            End If

                            If subitem.CustomField5 <> "" Then
                                .Parameters.AddWithValue("@CustomField5", subitem.CustomField5)
                                sField = sField & ",CustomField5"

                                sSubValue = sSubValue & ",@CustomField5"
                            End If

                            If subitem.CustomField6 <> "" Then
                                .Parameters.AddWithValue("@CustomField6", subitem.CustomField6)
                                sField = sField & ",CustomField6"

                                sSubValue = sSubValue & ",@CustomField6"
                            End If

                            If subitem.CustomField7 <> "" Then
                                .Parameters.AddWithValue("@CustomField7", subitem.CustomField7)
                                sField = sField & ",CustomField7"

                                sSubValue = sSubValue & ",@CustomField7"
                            End If

                            If subitem.CustomField8 <> "" Then
                                .Parameters.AddWithValue("@CustomField8", subitem.CustomField8)
                                sField = sField & ",CustomField8"

                                sSubValue = sSubValue & ",@CustomField8"
                            End If

                            If subitem.CustomField9 <> "" Then
                                .Parameters.AddWithValue("@CustomField9", subitem.CustomField9)
                                sField = sField & ",CustomField9"

                                sSubValue = sSubValue & ",@CustomField9"
                            End If

                            If subitem.CustomField10 <> "" Then
                                .Parameters.AddWithValue("@CustomField10", subitem.CustomField10)
                                sField = sField & ",CustomField10"

                                sSubValue = sSubValue & ",@CustomField10"
                            End If

                            If subitem.CustomField11 <> "" Then
                                .Parameters.AddWithValue("@CustomField11", subitem.CustomField11)
                                sField = sField & ",CustomField11"

                                sSubValue = sSubValue & ",@CustomField11"
                            End If

                            If subitem.CustomField12 <> "" Then
                                .Parameters.AddWithValue("@CustomField12", subitem.CustomField12)
                                sField = sField & ",CustomField12"

                                sSubValue = sSubValue & ",@CustomField12"
                            End If

                            If subitem.CustomField13 <> "" Then
                                .Parameters.AddWithValue("@CustomField13", subitem.CustomField13)
                                sField = sField & ",CustomField13"

                                sSubValue = sSubValue & ",@CustomField13"
                            End If

                            If subitem.CustomField14 <> "" Then
                                .Parameters.AddWithValue("@CustomField14", subitem.CustomField14)
                                sField = sField & ",CustomField14"

                                sSubValue = sSubValue & ",@CustomField14"
                            End If

                            If subitem.CustomField15 <> "" Then
                                .Parameters.AddWithValue("@CustomField15", subitem.CustomField15)
                                sField = sField & ",CustomField15"

                                sSubValue = sSubValue & ",@CustomField15"
                            End If

                            If subitem.PARENT_IDKEY <> "" Then
                                ' PARENT_IDKEY is stored as the line carries it and is not set
                                ' from the credit here.
                                .Parameters.AddWithValue("@PARENT_IDKEY", subitem.PARENT_IDKEY)
                                sField = sField & ",PARENT_IDKEY"

                                sSubValue = sSubValue & ",@PARENT_IDKEY"
                            End If

                            If subitem.GroupPARENT_IDKEY <> "" Then
                                ' GroupPARENT_IDKEY is written for top-level item lines too
                                ' whenever the line carries it. It is not cleared here.
                                .Parameters.AddWithValue("@GroupPARENT_IDKEY", subitem.GroupPARENT_IDKEY)
                                sField = sField & ",GroupPARENT_IDKEY"

                                sSubValue = sSubValue & ",@GroupPARENT_IDKEY"
                            End If

                            ' SeqNum must parse as a whole number in the Int32 range, or this
                            ' credit's remaining item lines are skipped.
                            If CStr(subitem.SeqNum) <> "" Then
                                .Parameters.AddWithValue("@SeqNum", Int32.Parse(subitem.SeqNum))
                                sField = sField & ",SeqNum"

                                sSubValue = sSubValue & ",@SeqNum"
                            End If

                            ' With TxnLineID, ItemRef_ListID and Quantity set, the text is "INSERT
                            ' INTO itemlineret ( TxnLineID,ItemRef_ListID,Quantity ) VALUES (
                            ' @TxnLineID,@ItemRef_ListID,@Quantity )", with the parameters added
                            ' in that order.
                            sSql = sSql & sField & " ) VALUES ( " & sSubValue & " )"

                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = sSql

                        End With
                        ' Each item line is stored as soon as this runs, before the next line is
                        ' built.
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                    Next
                Catch ex As Exception
                    ' The Catch disposes the command that failed, because the Dispose after
                    ' ExecuteNonQuery was skipped.
                    If commandAccess IsNot Nothing Then commandAccess.Dispose()
                    ' A failed item line stops this credit's item lines at that point. Earlier
                    ' inserts and the delete remain, and NewError again receives an empty TxnID.
                    glog.LogEntry(gError, "Error Populating Access db. TxnID:" & item.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                End Try
            Else
                ' Like the expense-line Else, this delete is outside any Try, so an exception here
                ' leaves the method.
                DeleteChildRecordFromDB("itemlineret", item.TxnID)
            End If
        Next

        'ItemgrouplineRet
        For Each item In _CreditCardCreditList
            ' A credit with no group lines gets only the group delete in the Else below, and no
            ' nested item-line delete.
            If item.itemGroupLineRetList.Count > 0 Then
                ' The group section also uses one Try per credit, and that Try covers both the
                ' group rows and their nested lines.
                Try
                    ' A cancel here returns before this credit's group delete runs.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' The group delete runs once per credit, before any group line or nested item
                    ' line is written.
                    DeleteChildRecordFromDB("itemgrouplineret", item.TxnID)

                    ' The status text reads "ItemGroupLine", while the table written is
                    ' itemgrouplineret.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim iCount As Long = 0
                    ' The total counts group lines only, so a credit with two groups reports out
                    ' of 2 whatever their nested lines number.
                    Dim iTotalCount As Long = item.itemGroupLineRetList.Count
                    For Each subitem In item.itemGroupLineRetList
                        iCount += 1
                        ' Progress counts group lines only. Nested item lines raise no
                        ' RecordEvent, so a group with many nested lines still advances the count
                        ' by one.
                        RaiseEvent RecordEvent(iCount, iTotalCount)

                        sField = ""
                        sSubValue = ""
                        ' The group insert starts as "INSERT INTO itemgrouplineret ( ".
                        sSql = "" & "INSERT INTO " & "itemgrouplineret" & " ( "
                        commandAccess = New OleDbCommand()
                        With commandAccess
                            .Parameters.Clear()

                            ' TxnLineID must stay first in the group insert for the same comma
                            ' reason.
                            If subitem.TxnLineID <> "" Then
                                ' The group line's TxnLineID is also the key passed to the delete
                                ' of its nested item lines once the group row is stored.
                                .Parameters.AddWithValue("@TxnLineID", subitem.TxnLineID)
                                sField = sField & "TxnLineID"
                                sSubValue = sSubValue & "@TxnLineID"
                            End If

                            If subitem.ItemRef_ListID <> "" Then
                                ' The item reference pair on a group line is added half by half.
                                .Parameters.AddWithValue("@ItemRef_ListID", subitem.ItemRef_ListID)
                                sField = sField & ",ItemRef_ListID"

                                sSubValue = sSubValue & ",@ItemRef_ListID"
                            End If

                            If subitem.ItemRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemRef_FullName", subitem.ItemRef_FullName)
                                sField = sField & ",ItemRef_FullName"

                                sSubValue = sSubValue & ",@ItemRef_FullName"
                            End If

                            If subitem.ItemGroupRef_ListID <> "" Then
                                ' The item group reference pair follows the same independent
                                ' tests.
                                .Parameters.AddWithValue("@ItemGroupRef_ListID", subitem.ItemGroupRef_ListID)
                                sField = sField & ",ItemGroupRef_ListID"

                                sSubValue = sSubValue & ",@ItemGroupRef_ListID"
                            End If

                            If subitem.ItemGroupRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemGroupRef_FullName", subitem.ItemGroupRef_FullName)
                                sField = sField & ",ItemGroupRef_FullName"

                                sSubValue = sSubValue & ",@ItemGroupRef_FullName"
                            End If

                            If subitem.Desc <> "" Then
                                ' The group description uses the bracketed [Desc] column and the
                                ' positional @FooDesc placeholder.
                                .Parameters.AddWithValue("@FooDesc", subitem.Desc)
                                sField = sField & ",[Desc]"

                                sSubValue = sSubValue & ",@FooDesc"
                            End If

                            If subitem.Quantity <> "" Then
                                ' The group Quantity is parsed with the invariant culture, as on
                                ' item lines.
                                .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(subitem.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                sField = sField & ",Quantity"

                                sSubValue = sSubValue & ",@Quantity"
                            End If

                            If subitem.UnitOfMeasure <> "" Then
                                ' UnitOfMeasure on a group line is stored as text.
                                .Parameters.AddWithValue("@UnitOfMeasure", subitem.UnitOfMeasure)
                                sField = sField & ",UnitOfMeasure"

                                sSubValue = sSubValue & ",@UnitOfMeasure"
                            End If

                            If subitem.OverrideUOMSetRef_ListID <> "" Then
                                ' The override unit set pair is written only where each half has
                                ' text.
                                .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", subitem.OverrideUOMSetRef_ListID)
                                sField = sField & ",OverrideUOMSetRef_ListID"

                                sSubValue = sSubValue & ",@OverrideUOMSetRef_ListID"
                            End If

                            If subitem.OverrideUOMSetRef_FullName <> "" Then
                                .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", subitem.OverrideUOMSetRef_FullName)
                                sField = sField & ",OverrideUOMSetRef_FullName"

                                sSubValue = sSubValue & ",@OverrideUOMSetRef_FullName"
                            End If

                            ' TotalAmount goes through Convert.ToDecimal with the invariant culture,
                            ' and a bad value throws into the Catch below.
                            If subitem.TotalAmount <> "" Then
                                .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(subitem.TotalAmount, System.Globalization.CultureInfo.InvariantCulture))
                                sField = sField & ",TotalAmount"

                                sSubValue = sSubValue & ",@TotalAmount"
                            End If

                            If subitem.CustomField1 <> "" Then
                                ' The group line's custom fields allow gaps, as on the other line
                                ' tables.
                                .Parameters.AddWithValue("@CustomField1", subitem.CustomField1)
                                sField = sField & ",CustomField1"

                                sSubValue = sSubValue & ",@CustomField1"
                            End If

                            If subitem.CustomField2 <> "" Then
                                .Parameters.AddWithValue("@CustomField2", subitem.CustomField2)
                                sField = sField & ",CustomField2"

                                sSubValue = sSubValue & ",@CustomField2"
                            End If

                            If subitem.CustomField3 <> "" Then
                                .Parameters.AddWithValue("@CustomField3", subitem.CustomField3)
                                sField = sField & ",CustomField3"

                                sSubValue = sSubValue & ",@CustomField3"
                            End If

                            If subitem.CustomField4 <> "" Then
                                .Parameters.AddWithValue("@CustomField4", subitem.CustomField4)
                                sField = sField & ",CustomField4"

                                sSubValue = sSubValue & ",@CustomField4"
                            End If

                            If subitem.CustomField5 <> "" Then
                                .Parameters.AddWithValue("@CustomField5", subitem.CustomField5)
                                sField = sField & ",CustomField5"

                                sSubValue = sSubValue & ",@CustomField5"
                            End If

                            If subitem.CustomField6 <> "" Then
                                .Parameters.AddWithValue("@CustomField6", subitem.CustomField6)
                                sField = sField & ",CustomField6"

                                sSubValue = sSubValue & ",@CustomField6"
                            End If

                            If subitem.CustomField7 <> "" Then
                                .Parameters.AddWithValue("@CustomField7", subitem.CustomField7)
                                sField = sField & ",CustomField7"

                                sSubValue = sSubValue & ",@CustomField7"
                            End If

                            If subitem.CustomField8 <> "" Then
                                .Parameters.AddWithValue("@CustomField8", subitem.CustomField8)
                                sField = sField & ",CustomField8"

                                sSubValue = sSubValue & ",@CustomField8"
                            End If

                            If subitem.CustomField9 <> "" Then
                                .Parameters.AddWithValue("@CustomField9", subitem.CustomField9)
                                sField = sField & ",CustomField9"

                                sSubValue = sSubValue & ",@CustomField9"
                            End If

                            If subitem.CustomField10 <> "" Then
                                .Parameters.AddWithValue("@CustomField10", subitem.CustomField10)
                                sField = sField & ",CustomField10"

                                sSubValue = sSubValue & ",@CustomField10"
                            End If

                            If subitem.CustomField11 <> "" Then
                                .Parameters.AddWithValue("@CustomField11", subitem.CustomField11)
                                sField = sField & ",CustomField11"

                                sSubValue = sSubValue & ",@CustomField11"
                            End If

                            If subitem.CustomField12 <> "" Then
                                .Parameters.AddWithValue("@CustomField12", subitem.CustomField12)
                                sField = sField & ",CustomField12"

                                sSubValue = sSubValue & ",@CustomField12"
                            End If

                            If subitem.CustomField13 <> "" Then
                                .Parameters.AddWithValue("@CustomField13", subitem.CustomField13)
                                sField = sField & ",CustomField13"

                                sSubValue = sSubValue & ",@CustomField13"
                            End If

                            If subitem.CustomField14 <> "" Then
                                .Parameters.AddWithValue("@CustomField14", subitem.CustomField14)
                                sField = sField & ",CustomField14"

                                sSubValue = sSubValue & ",@CustomField14"
                            End If

                            If subitem.CustomField15 <> "" Then
                                .Parameters.AddWithValue("@CustomField15", subitem.CustomField15)
                                sField = sField & ",CustomField15"

                                sSubValue = sSubValue & ",@CustomField15"
                            End If

                            If subitem.PARENT_IDKEY <> "" Then
                                ' The group line's PARENT_IDKEY is stored as the line carries it.
                                .Parameters.AddWithValue("@PARENT_IDKEY", subitem.PARENT_IDKEY)
                                sField = sField & ",PARENT_IDKEY"

                                sSubValue = sSubValue & ",@PARENT_IDKEY"
                            End If

                            If CStr(subitem.SeqNum) <> "" Then
                                ' A SeqNum that Int32.Parse rejects here throws before the group
                                ' row is inserted, so neither the group row nor its nested lines
                                ' are written.
                                .Parameters.AddWithValue("@SeqNum", Int32.Parse(subitem.SeqNum))
                                sField = sField & ",SeqNum"

                                sSubValue = sSubValue & ",@SeqNum"
                            End If

                            ' The group statement is completed with the column and placeholder
                            ' lists built above.
                            sSql = sSql & sField & " ) VALUES ( " & sSubValue & " )"

                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = sSql

                        End With
                        ' The group row is inserted before its nested lines are deleted and
                        ' rewritten, so a failure among the nested lines leaves this group row
                        ' stored.
                        commandAccess.ExecuteNonQuery()
                        ' The group command is disposed before the nested loop creates its own
                        ' commands.
                        commandAccess.Dispose()

                        'Populate ItemLineRet within ItemGroupLine
                        DeleteChildRecordFromDB("itemlineret", subitem.TxnLineID)

                        ' Nested lines use the same column set and the same positional rules as
                        ' the top-level item lines. An empty nested list writes nothing, but the
                        ' delete above has already run.
                        For Each subsubitem In subitem.itemLineRetList
                            ' The nested loop reuses sField, sSubValue and sSql, which still hold
                            ' the group insert that just ran, so they are cleared first.
                            sField = ""
                            sSubValue = ""
                            ' Nested lines go into the same itemlineret table as top-level item
                            ' lines. This statement adds no column to mark them as nested beyond
                            ' the values the line itself carries.
                            sSql = "" & "INSERT INTO " & "itemlineret " & "( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID must stay first here too, since every later column
                                ' starts with a comma.
                                If subsubitem.TxnLineID <> "" Then
                                    ' The nested line key stays first in the columns, the
                                    ' placeholders and the parameters.
                                    .Parameters.AddWithValue("@TxnLineID", subsubitem.TxnLineID)
                                    sField = sField & "TxnLineID"
                                    sSubValue = sSubValue & "@TxnLineID"
                                End If

                                If subsubitem.ItemRef_ListID <> "" Then
                                    ' The nested item reference pair is added half by half.
                                    .Parameters.AddWithValue("@ItemRef_ListID", subsubitem.ItemRef_ListID)
                                    sField = sField & ",ItemRef_ListID"

                                    sSubValue = sSubValue & ",@ItemRef_ListID"
                                End If

                                If subsubitem.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", subsubitem.ItemRef_FullName)
                                    sField = sField & ",ItemRef_FullName"

                                    sSubValue = sSubValue & ",@ItemRef_FullName"
                                End If

                                If subsubitem.SalesRepRef_ListID <> "" Then
                                    ' The nested sales rep pair follows the same independent
                                    ' tests.
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", subsubitem.SalesRepRef_ListID)
                                    sField = sField & ",SalesRepRef_ListID"

                                    sSubValue = sSubValue & ",@SalesRepRef_ListID"
                                End If

                                If subsubitem.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", subsubitem.SalesRepRef_FullName)
                                    sField = sField & ",SalesRepRef_FullName"

                                    sSubValue = sSubValue & ",@SalesRepRef_FullName"
                                End If

                                If subsubitem.InvSiteRef_ListID <> "" Then
                                    ' The nested inventory site and site location pairs are each
                                    ' written only where a half has text.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", subsubitem.InvSiteRef_ListID)
                                    sField = sField & ",InvSiteRef_ListID"

                                    sSubValue = sSubValue & ",@InvSiteRef_ListID"
                                End If

                                If subsubitem.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", subsubitem.InvSiteRef_FullName)
                                    sField = sField & ",InvSiteRef_FullName"

                                    sSubValue = sSubValue & ",@InvSiteRef_FullName"
                                End If

                                If subsubitem.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", subsubitem.InvSiteLocRef_ListID)
                                    sField = sField & ",InvSiteLocRef_ListID"

                                    sSubValue = sSubValue & ",@InvSiteLocRef_ListID"
                                End If

                                If subsubitem.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", subsubitem.InvSiteLocRef_FullName)
                                    sField = sField & ",InvSiteLocRef_FullName"

                                    sSubValue = sSubValue & ",@InvSiteLocRef_FullName"
                                End If

                                If subsubitem.SerialNumber <> "" Then
                                    ' Serial and lot numbers on nested lines are plain text, as on
                                    ' top-level lines.
                                    .Parameters.AddWithValue("@SerialNumber", subsubitem.SerialNumber)
                                    sField = sField & ",SerialNumber"

                                    sSubValue = sSubValue & ",@SerialNumber"
                                End If

                                If subsubitem.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", subsubitem.LotNumber)
                                    sField = sField & ",LotNumber"

                                    sSubValue = sSubValue & ",@LotNumber"
                                End If

                                If subsubitem.Desc <> "" Then
                                    ' The nested description uses [Desc] and the positional
                                    ' @FooDesc placeholder.
                                    .Parameters.AddWithValue("@FooDesc", subsubitem.Desc)
                                    sField = sField & ",[Desc]"

                                    sSubValue = sSubValue & ",@FooDesc"
                                End If

                                If subsubitem.Quantity <> "" Then
                                    ' The nested Quantity uses the invariant culture, so a comma
                                    ' is read as a group separator.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(subsubitem.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                    sField = sField & ",Quantity"

                                    sSubValue = sSubValue & ",@Quantity"
                                End If

                                If subsubitem.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", subsubitem.UnitOfMeasure)
                                    sField = sField & ",UnitOfMeasure"

                                    sSubValue = sSubValue & ",@UnitOfMeasure"
                                End If

                                If subsubitem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", subsubitem.OverrideUOMSetRef_ListID)
                                    sField = sField & ",OverrideUOMSetRef_ListID"

                                    sSubValue = sSubValue & ",@OverrideUOMSetRef_ListID"
                                End If

                                If subsubitem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", subsubitem.OverrideUOMSetRef_FullName)
                                    sField = sField & ",OverrideUOMSetRef_FullName"

                                    sSubValue = sSubValue & ",@OverrideUOMSetRef_FullName"
                                End If

                                If subsubitem.Cost <> "" Then
                                    ' The nested Cost is parsed on its own, and Amount is not
                                    ' derived from it.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(subsubitem.Cost, System.Globalization.CultureInfo.InvariantCulture))
                                    sField = sField & ",Cost"

                                    sSubValue = sSubValue & ",@Cost"
                                End If

                                If subsubitem.Amount <> "" Then
                                    ' The nested Amount is stored only when the line carries one.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(subsubitem.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    sField = sField & ",Amount"

                                    sSubValue = sSubValue & ",@Amount"
                                End If

                                If subsubitem.CustomerRef_ListID <> "" Then
                                    ' The nested customer reference pair is added half by half.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", subsubitem.CustomerRef_ListID)
                                    sField = sField & ",CustomerRef_ListID"

                                    sSubValue = sSubValue & ",@CustomerRef_ListID"
                                End If

                                If subsubitem.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", subsubitem.CustomerRef_FullName)
                                    sField = sField & ",CustomerRef_FullName"

                                    sSubValue = sSubValue & ",@CustomerRef_FullName"
                                End If

                                If subsubitem.ClassRef_ListID <> "" Then
                                    ' The nested class reference pair is handled the same way.
                                    .Parameters.AddWithValue("@ClassRef_ListID", subsubitem.ClassRef_ListID)
                                    sField = sField & ",ClassRef_ListID"

                                    sSubValue = sSubValue & ",@ClassRef_ListID"
                                End If

                                If subsubitem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", subsubitem.ClassRef_FullName)
                                    sField = sField & ",ClassRef_FullName"

                                    sSubValue = sSubValue & ",@ClassRef_FullName"
                                End If

                                If subsubitem.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", subsubitem.SalesTaxCodeRef_ListID)
                                    sField = sField & ",SalesTaxCodeRef_ListID"

                                    sSubValue = sSubValue & ",@SalesTaxCodeRef_ListID"
                                End If

                                If subsubitem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", subsubitem.SalesTaxCodeRef_FullName)
                                    sField = sField & ",SalesTaxCodeRef_FullName"

                                    sSubValue = sSubValue & ",@SalesTaxCodeRef_FullName"
                                End If

                                If subsubitem.BillableStatus <> "" Then
                                    ' The nested BillableStatus is stored as text.
                                    .Parameters.AddWithValue("@BillableStatus", subsubitem.BillableStatus)
                                    sField = sField & ",BillableStatus"

                                    sSubValue = sSubValue & ",@BillableStatus"
                                End If

                                If subsubitem.LinkedTxnID <> "" Then
                                    ' The nested linked IDs are written independently of each
                                    ' other.
                                    .Parameters.AddWithValue("@LinkedTxnID", subsubitem.LinkedTxnID)
                                    sField = sField & ",LinkedTxnID"

                                    sSubValue = sSubValue & ",@LinkedTxnID"
                                End If

                                If subsubitem.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", subsubitem.LinkedTxnLineID)
                                    sField = sField & ",LinkedTxnLineID"

                                    sSubValue = sSubValue & ",@LinkedTxnLineID"
                                End If

                                If subsubitem.CustomField1 <> "" Then
                                    ' The nested custom fields allow gaps, as on every other line
                                    ' table.
                                    .Parameters.AddWithValue("@CustomField1", subsubitem.CustomField1)
                                    sField = sField & ",CustomField1"

                                    sSubValue = sSubValue & ",@CustomField1"
                                End If

                                If subsubitem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", subsubitem.CustomField2)
                                    sField = sField & ",CustomField2"

                                    sSubValue = sSubValue & ",@CustomField2"
                                End If

                                If subsubitem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", subsubitem.CustomField3)
                                    sField = sField & ",CustomField3"

                                    sSubValue = sSubValue & ",@CustomField3"
                                End If

                                If subsubitem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", subsubitem.CustomField4)
                                    sField = sField & ",CustomField4"

                                    sSubValue = sSubValue & ",@CustomField4"
                                End If

                                If subsubitem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", subsubitem.CustomField5)
                                    sField = sField & ",CustomField5"

                                    sSubValue = sSubValue & ",@CustomField5"
                                End If

                                If subsubitem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", subsubitem.CustomField6)
                                    sField = sField & ",CustomField6"

                                    sSubValue = sSubValue & ",@CustomField6"
                                End If

                                If subsubitem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", subsubitem.CustomField7)
                                    sField = sField & ",CustomField7"

                                    sSubValue = sSubValue & ",@CustomField7"
                                End If

                                If subsubitem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", subsubitem.CustomField8)
                                    sField = sField & ",CustomField8"

                                    sSubValue = sSubValue & ",@CustomField8"
                                End If

                                If subsubitem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", subsubitem.CustomField9)
                                    sField = sField & ",CustomField9"

                                    sSubValue = sSubValue & ",@CustomField9"
                                End If

                                If subsubitem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", subsubitem.CustomField10)
                                    sField = sField & ",CustomField10"

                                    sSubValue = sSubValue & ",@CustomField10"
                                End If

                                If subsubitem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", subsubitem.CustomField11)
                                    sField = sField & ",CustomField11"

                                    sSubValue = sSubValue & ",@CustomField11"
                                End If

                                If subsubitem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", subsubitem.CustomField12)
                                    sField = sField & ",CustomField12"

                                    sSubValue = sSubValue & ",@CustomField12"
                                End If

                                If subsubitem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", subsubitem.CustomField13)
                                    sField = sField & ",CustomField13"

                                    sSubValue = sSubValue & ",@CustomField13"
                                End If

                                If subsubitem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", subsubitem.CustomField14)
                                    sField = sField & ",CustomField14"

                                    sSubValue = sSubValue & ",@CustomField14"
                                End If

                                If subsubitem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", subsubitem.CustomField15)
                                    sField = sField & ",CustomField15"

                                    sSubValue = sSubValue & ",@CustomField15"
                                End If

                                If subsubitem.PARENT_IDKEY <> "" Then
                                    ' The nested PARENT_IDKEY is stored as the line carries it.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", subsubitem.PARENT_IDKEY)
                                    sField = sField & ",PARENT_IDKEY"

                                    sSubValue = sSubValue & ",@PARENT_IDKEY"
                                End If

                                If subsubitem.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is taken as given. It is not filled from
                                    ' the enclosing group line's TxnLineID here.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", subsubitem.GroupPARENT_IDKEY)
                                    sField = sField & ",GroupPARENT_IDKEY"

                                    sSubValue = sSubValue & ",@GroupPARENT_IDKEY"
                                End If

                                ' A nested SeqNum that Int32.Parse rejects ends the whole group
                                ' section for this credit, not only the current group line.
                                If CStr(subsubitem.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(subsubitem.SeqNum))
                                    sField = sField & ",SeqNum"

                                    sSubValue = sSubValue & ",@SeqNum"
                                End If

                                ' The nested statement has the same form as the top-level
                                ' item-line insert.
                                sSql = sSql & sField & " ) VALUES ( " & sSubValue & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sSql

                            End With
                            ' Each nested line is stored as soon as this runs, so lines before a
                            ' failure remain.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next
                    Next
                Catch ex As Exception
                    ' The Catch disposes whichever command was last created, whether it was a
                    ' group command or a nested one.
                    If commandAccess IsNot Nothing Then commandAccess.Dispose()
                    ' A failure in a group line or in one of its nested item lines stops the
                    ' credit's group section at that point. Groups and nested lines already
                    ' written stay, and the loop moves on to the next credit.
                    glog.LogEntry(gError, "Error Populating Access db. TxnID:" & item.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                    ' The log line names the credit's TxnID but not the group line that failed;
                    ' the SQL text in sSql shows which statement it was.
                    NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                End Try
            Else
                ' Like the other Else deletes, this one is outside any Try, so an exception here
                ' ends the method.
                DeleteChildRecordFromDB("itemgrouplineret", item.TxnID)
            End If
        Next
    End Sub

#End Region

#End Region

End Class
