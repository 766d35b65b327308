Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Linq
Imports EDI.Constant

Partial Public Class Checks


    ''' <summary>
    ''' Writes each check in _checkList to the [check] table. A check is updated when its TxnID is
    ''' already stored and inserted otherwise. When gSupportSubTablesPopulate is set, each check's
    ''' child rows are then replaced, one table at a time. Failures are handled row by row: a row
    ''' that throws is logged, reported through NewError, and the loop moves on. Nothing here runs
    ''' inside a transaction, so rows written before a failure or a cancel stay written.
    ''' </summary>
    Private Sub AccessPopulate(_checkList As List(Of Check))
        ' s1, sInsert, sValue and sVariableName are shared by every statement built below and
        ' reset at the start of each one. The Catch blocks log sInsert, so the log shows SQL text
        ' with @ placeholders, never the values bound to them.
        Dim s1 As String = ""
        ' sInsert is reset at the start of each statement and is also the text written to the
        ' error log. If the lookup fails before a new statement is started, the log shows the
        ' previous check's statement, or an empty string for the first check.
        Dim sInsert As String = ""
        ' sValue collects the placeholder side of each INSERT while s1 collects the column side.
        ' The update branch builds its SET list in sInsert alone and never reads sValue.
        Dim sValue As String = ""
        ' sVariableName holds the column name of the field being handled. Each block assigns it
        ' first, and both the AddWithValue call and the text fragment read it, so the two always
        ' name the same column.
        Dim sVariableName As String = ""
        ' iRow is an Object because ExecuteScalar returns one. With Option Strict Off, the later
        ' comparison with 0 is late bound. It is declared once for the whole method, not once per
        ' check.
        Dim iRow As Object = 0
        ' Each check has its own Try, so a value that fails to convert or insert drops only that
        ' check, and the loop goes on with the next one.
        For Each os As Check In _checkList
            ' The progress events, the cancel test, the lookup and the write all sit inside this
            ' Try. An exception thrown by a handler of StatusEvent or RecordEvent is therefore
            ' caught and reported against this check too.
            Try
                ' The status text is the same for every check. Only RecordEvent tells a listener
                ' how far the loop has come.
                RaiseEvent StatusEvent("Sending to database: Check")
                ' gRecordSent and gtotalRecord are shared counters, so this progress runs across
                ' the whole job and does not restart for this list. The check is counted before
                ' the cancel test, so a cancelled check is already included in the count.
                gRecordSent = gRecordSent + 1
                ' For example, if 40 records were sent earlier in the job and gtotalRecord is 120,
                ' this check reports 41 of 120.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Cancelling here leaves the method at once. The remaining checks and every
                ' sub-table pass are skipped, and rows already written are kept.
                If gCancel Then
                    ' CancelEvent is raised once before leaving. The Try has no Finally, so
                    ' nothing else in this method runs after the Exit Sub.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' check whether the record is there already (in case populate was done earlier and something changed)
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) always returns exactly one row, 0 when no TxnID matches, so
                    ' ExecuteScalar yields a number here rather than Nothing. [check] is bracketed
                    ' because CHECK is a reserved word in Access SQL.
                    s1 = "SELECT COUNT(*) FROM [check] WHERE TxnID = @TxnID"
                    ' commandAccess is assigned here, not declared. The lookup, the update, the
                    ' insert and every child insert reuse this one variable, and each Catch
                    ' disposes whatever command it holds at that moment.
                    commandAccess = New OleDbCommand(s1, oConnAccess)
                    ' If() replaces a Nothing TxnID with an empty string so the parameter always
                    ' carries a value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(os.TxnID, ""))
                    ' The boxed count lands in iRow. When the condition above is false, this
                    ' lookup does not run. The test below then reads iRow as the previous check
                    ' left it, or the initial 0 for the first check, which sends that check to the
                    ' insert.
                    iRow = commandAccess.ExecuteScalar()
                    ' Disposing the lookup command does not close oConnAccess. The update or
                    ' insert below uses the same connection next.
                    commandAccess.Dispose()
                End If

                ' Any count above 0 means the TxnID is already stored, so the check is updated in
                ' place. A count of 0 sends it to the insert branch.
                If iRow > 0 Then 'already exist
                    'record exist so just update

                    sInsert = "UPDATE [check] Set "
                    ' OleDb against Access binds parameters by position, not by name; the @names
                    ' in the text only mark where values go. Each field therefore adds its
                    ' parameter in the same step that appends its placeholder, and the order of
                    ' the AddWithValue calls must match the order of the placeholders in sInsert.
                    commandAccess = New OleDbCommand()
                    ' Inside this With block every leading dot refers to the new commandAccess.
                    ' Parameters are gathered on a command that has no text or connection yet.
                    With commandAccess
                        ' A freshly created command already has an empty parameter collection, so
                        ' this Clear changes nothing. The first AddWithValue below therefore takes
                        ' position one.
                        .Parameters.Clear()
                        ' TimeCreated is the only SET fragment written without a leading comma.
                        ' Every fragment after it begins with one.
                        sVariableName = "TimeCreated"
                        ' In VB a Nothing string compares equal to "", so this test, like each one
                        ' below, skips a field that is Nothing or empty. A skipped field is left
                        ' out of SET, so the stored column keeps its old value instead of being
                        ' cleared.
                        If os.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws FormatException, which lands in the Catch below and
                            ' drops the whole check, not just this field.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDateTime(os.TimeCreated))
                            ' This fragment is "TimeCreated=@TimeCreated" directly after "Set ".
                            ' When TimeCreated is skipped, the next fragment that is written
                            ' begins with a comma right after "Set ", and the Replace at the end
                            ' of the block removes that comma.
                            sInsert = sInsert & "TimeCreated=@" & sVariableName
                        End If

                        ' TimeModified goes through the same current-culture date conversion as
                        ' TimeCreated, so both must be in a form the running culture can read.
                        sVariableName = "TimeModified"
                        If os.TimeModified <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDateTime(os.TimeModified))
                            sInsert = sInsert & ",TimeModified=@" & sVariableName
                        End If

                        ' EditSequence is bound as text with no conversion, so any non-empty value
                        ' is written exactly as received.
                        sVariableName = "EditSequence"
                        If os.EditSequence <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.EditSequence)
                            sInsert = sInsert & ",EditSequence=@" & sVariableName
                        End If

                        ' Int32.Parse allows leading and trailing spaces and a leading sign, so "
                        ' 42 " binds as 42. A group separator, as in "1,000", throws.
                        sVariableName = "TxnNumber"
                        If os.TxnNumber <> "" Then
                            ' Int32.Parse accepts only a whole number from -2147483648 to
                            ' 2147483647. "12.0" throws FormatException and "3000000000" throws
                            ' OverflowException, and either one drops the check.
                            .Parameters.AddWithValue("@" & sVariableName, Int32.Parse(os.TxnNumber))
                            ' With TxnNumber "42", the text gains ",TxnNumber=@TxnNumber" and the
                            ' next position holds an Int32 parameter with the value 42.
                            sInsert = sInsert & ",TxnNumber=@" & sVariableName
                        End If

                        ' The account reference is written as two separate columns, each with its
                        ' own empty test. A ListID can be updated while the full name stays as
                        ' stored, or the other way round.
                        sVariableName = "AccountRef_ListID"
                        If os.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.AccountRef_ListID)
                            sInsert = sInsert & ",AccountRef_ListID=@" & sVariableName
                        End If

                        ' AccountRef_FullName is bound as text. When it is empty, the stored full
                        ' name is kept even if the ListID beside it changes in this same
                        ' statement.
                        sVariableName = "AccountRef_FullName"
                        If os.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.AccountRef_FullName)
                            sInsert = sInsert & ",AccountRef_FullName=@" & sVariableName
                        End If

                        ' The payee reference pair follows the same rule as the account pair: each
                        ' is bound as text and left unchanged in the row when empty.
                        sVariableName = "PayeeEntityRef_ListID"
                        If os.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.PayeeEntityRef_ListID)
                            sInsert = sInsert & ",PayeeEntityRef_ListID=@" & sVariableName
                        End If

                        sVariableName = "PayeeEntityRef_FullName"
                        If os.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.PayeeEntityRef_FullName)
                            sInsert = sInsert & ",PayeeEntityRef_FullName=@" & sVariableName
                        End If

                        ' RefNumber is bound as text, so a value such as "00123" keeps its leading
                        ' zeros.
                        sVariableName = "RefNumber"
                        If os.RefNumber <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.RefNumber)
                            sInsert = sInsert & ",RefNumber=@" & sVariableName
                        End If

                        ' TxnDate also uses the current-culture conversion. Text with no time part
                        ' is read as midnight of that day.
                        sVariableName = "TxnDate"
                        If os.TxnDate <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDateTime(os.TxnDate))
                            sInsert = sInsert & ",TxnDate=@" & sVariableName
                        End If

                        ' AddWithValue infers the parameter type from the value it is given, so
                        ' Amount binds as a Decimal, not as text.
                        sVariableName = "Amount"
                        If os.Amount <> "" Then
                            ' Convert.ToDecimal reads the amount with the invariant culture, so
                            ' "12.50" reads as 12.5 whatever the culture of the running process.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(os.Amount, System.Globalization.CultureInfo.InvariantCulture))
                            ' The invariant-culture reading treats a comma as a thousands
                            ' separator and does not accept exponent notation. "1,234.50" binds as
                            ' 1234.50, while "1E3" throws FormatException and drops the check.
                            sInsert = sInsert & ",Amount=@" & sVariableName
                        End If

                        ' The currency reference pair is bound as text, like the other references,
                        ' and each half is skipped on its own when empty.
                        sVariableName = "CurrencyRef_ListID"
                        If os.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.CurrencyRef_ListID)
                            sInsert = sInsert & ",CurrencyRef_ListID=@" & sVariableName
                        End If

                        sVariableName = "CurrencyRef_FullName"
                        If os.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.CurrencyRef_FullName)
                            sInsert = sInsert & ",CurrencyRef_FullName=@" & sVariableName
                        End If

                        sVariableName = "ExchangeRate"
                        If os.ExchangeRate <> "" Then
                            ' ExchangeRate and AmountInHomeCurrency go through the same
                            ' invariant-culture conversion as Amount.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(os.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
                            ' With ExchangeRate "1.25", the text gains
                            ' ",ExchangeRate=@ExchangeRate" and a Decimal parameter holding 1.25.
                            sInsert = sInsert & ",ExchangeRate=@" & sVariableName
                        End If

                        ' AmountInHomeCurrency is converted on its own. Nothing here checks it
                        ' against Amount or ExchangeRate.
                        sVariableName = "AmountInHomeCurrency"
                        If os.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(os.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
                            sInsert = sInsert & ",AmountInHomeCurrency=@" & sVariableName
                        End If

                        sVariableName = "Memo"
                        If os.Memo <> "" Then
                            ' Memo is bracketed because it is a reserved word in Access SQL. Its
                            ' parameter name carries the Foo prefix, and the placeholder in the
                            ' text uses the same name. Binding is still by position.
                            .Parameters.AddWithValue("@Foo" & sVariableName, os.Memo)
                            ' With a memo set, the text gains ",[Memo]=@FooMemo". The parameter
                            ' added at this position carries the name @FooMemo.
                            sInsert = sInsert & ",[" & sVariableName & "]=@Foo" & sVariableName
                        End If

                        sVariableName = "Address_Addr1"
                        If os.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Addr1)
                            sInsert = sInsert & ",Address_Addr1=@" & sVariableName
                        End If

                        sVariableName = "Address_Addr2"
                        If os.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Addr2)
                            sInsert = sInsert & ",Address_Addr2=@" & sVariableName
                        End If

                        sVariableName = "Address_Addr3"
                        If os.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Addr3)
                            sInsert = sInsert & ",Address_Addr3=@" & sVariableName
                        End If

                        sVariableName = "Address_Addr4"
                        If os.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Addr4)
                            sInsert = sInsert & ",Address_Addr4=@" & sVariableName
                        End If

                        sVariableName = "Address_Addr5"
                        If os.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Addr5)
                            sInsert = sInsert & ",Address_Addr5=@" & sVariableName
                        End If

                        sVariableName = "Address_City"
                        If os.Address_City <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_City)
                            sInsert = sInsert & ",Address_City=@" & sVariableName
                        End If

                        sVariableName = "Address_State"
                        If os.Address_State <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_State)
                            sInsert = sInsert & ",Address_State=@" & sVariableName
                        End If

                        sVariableName = "Address_PostalCode"
                        If os.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_PostalCode)
                            sInsert = sInsert & ",Address_PostalCode=@" & sVariableName
                        End If

                        sVariableName = "Address_Country"
                        If os.Address_Country <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Country)
                            sInsert = sInsert & ",Address_Country=@" & sVariableName
                        End If

                        ' Address_Note is the last field of the address group. Like the others, it
                        ' leaves the stored value unchanged when it is empty.
                        sVariableName = "Address_Note"
                        If os.Address_Note <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Note)
                            sInsert = sInsert & ",Address_Note=@" & sVariableName
                        End If

                        ' IsToBePrinted binds as a Boolean parameter, so the column receives true
                        ' or false, never the original text.
                        sVariableName = "IsToBePrinted"
                        If os.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean on text accepts only "true" or "false", in any
                            ' case and with surrounding spaces. "1", "0", "yes" or "no" throw
                            ' FormatException and drop the check.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToBoolean(os.IsToBePrinted))
                            sInsert = sInsert & ",IsToBePrinted=@" & sVariableName
                        End If

                        ' IsTaxIncluded follows the same true/false text rule as IsToBePrinted.
                        sVariableName = "IsTaxIncluded"
                        If os.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToBoolean(os.IsTaxIncluded))
                            sInsert = sInsert & ",IsTaxIncluded=@" & sVariableName
                        End If

                        ' The sales tax code reference pair is bound as text and each half is
                        ' tested on its own.
                        sVariableName = "SalesTaxCodeRef_ListID"
                        If os.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.SalesTaxCodeRef_ListID)
                            sInsert = sInsert & ",SalesTaxCodeRef_ListID=@" & sVariableName
                        End If

                        sVariableName = "SalesTaxCodeRef_FullName"
                        If os.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.SalesTaxCodeRef_FullName)
                            sInsert = sInsert & ",SalesTaxCodeRef_FullName=@" & sVariableName
                        End If

                        ' ExternalGUID is bound as text and its format is not checked here.
                        sVariableName = "ExternalGUID"
                        If os.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.ExternalGUID)
                            sInsert = sInsert & ",ExternalGUID=@" & sVariableName
                        End If

                        sVariableName = "LSData"
                        ' LSData is set to an empty string on every update, whatever the check
                        ' holds. The insert branch below never names this column.
                        .Parameters.AddWithValue("@" & sVariableName, "")
                        ' Because this fragment is always present, the SET list is never empty.
                        ' With every optional field skipped, the text becomes "UPDATE [check] Set
                        ' LSData=@LSData WHERE TxnID=@TxnID" once the Replace below has run.
                        sInsert = sInsert & ",LSData=@" & sVariableName

                        ' UserData is written only when it is non-empty, so an empty value keeps
                        ' what is stored. gSupportUserDataField has no effect here; it only
                        ' decides, together with the other two tests, whether the lookup runs.
                        sVariableName = "UserData"
                        If os.UserData <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.UserData)
                            sInsert = sInsert & ",UserData=@" & sVariableName
                        End If

                        sVariableName = "TxnID"
                        ' TxnID is added last because its placeholder is the last one in the text,
                        ' inside the WHERE clause. Adding it earlier would bind the TxnID value to
                        ' a SET column, since binding is by position.
                        .Parameters.AddWithValue("@" & sVariableName, If(os.TxnID, ""))
                        ' With TxnID "ABC-1", the text ends " WHERE TxnID=@TxnID" and the last
                        ' parameter holds "ABC-1".
                        sInsert = sInsert & " WHERE TxnID=@" & sVariableName
                        ' Replace matches only the exact text "UPDATE [check] Set ,". It removes
                        ' the stray comma left when TimeCreated was skipped, so "UPDATE [check]
                        ' Set ,TimeModified=@TimeModified" becomes "UPDATE [check] Set
                        ' TimeModified=@TimeModified". When TimeCreated was written it changes
                        ' nothing.
                        sInsert = sInsert.Replace("UPDATE [check] Set ,", "UPDATE [check] Set ")

                        ' Connection, type and text are assigned only after every field has been
                        ' visited, because the statement text is complete only at this point.
                        .Connection = oConnAccess
                        ' CommandType.Text is already the default for a new OleDbCommand. Setting
                        ' it keeps the three assignments together.
                        .CommandType = CommandType.Text
                        .CommandText = sInsert
                    End With
                    ' The return value of ExecuteNonQuery is not read. gRowsUpdated therefore
                    ' counts statements that ran without an exception, not rows that changed.
                    commandAccess.ExecuteNonQuery()
                    ' Disposing releases this command along with its parameters. The next check
                    ' builds a new one from scratch.
                    commandAccess.Dispose()

                    ' This method never resets gRowsUpdated, so each call adds to whatever total
                    ' it already holds.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'record not found
                    'insert new record


                    s1 = ""
                    ' sValue is cleared together with s1 so that no column or placeholder from the
                    ' previous check carries into this statement.
                    sValue = ""
                    ' Column names go into s1 and placeholders into sValue in matching order, and
                    ' the two are joined at the end. A column and its placeholder must always be
                    ' appended together, and in the same order as the AddWithValue calls.
                    sInsert = "INSERT INTO [check] ( "
                    ' A new command is created for the insert. The lookup command above was
                    ' disposed right after it ran.
                    commandAccess = New OleDbCommand()

                    With commandAccess
                        .Parameters.Clear()

                        sVariableName = "TxnID"
                        ' TxnID opens both lists without a leading comma. Each column after it
                        ' starts with one.
                        If os.TxnID <> "" Then
                            ' Unlike the update, the insert binds TxnID with no If() fallback,
                            ' because this block runs only when TxnID is non-empty.
                            .Parameters.AddWithValue("@" & sVariableName, os.TxnID)
                            s1 = s1 & "TxnID"
                            ' With TxnID "ABC-1" and nothing else set, s1 is "TxnID" and sValue is
                            ' "@TxnID" at this point.
                            sValue = sValue & "@" & sVariableName
                        End If

                        sVariableName = "TimeCreated"
                        ' A field skipped here is left out of the INSERT, so its column takes the
                        ' table default or Null.
                        If os.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDateTime(os.TimeCreated))
                            ' The comma and the name are appended together, so s1 grows to
                            ' "TxnID,TimeCreated" while sValue grows to "@TxnID,@TimeCreated".
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "TimeModified"
                        If os.TimeModified <> "" Then
                            ' TimeModified uses the same current-culture conversion as in the
                            ' update branch, so text the culture cannot read drops the insert as
                            ' well.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDateTime(os.TimeModified))
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "EditSequence"
                        If os.EditSequence <> "" Then
                            ' EditSequence is stored as text with no conversion, the same as in
                            ' the update branch.
                            .Parameters.AddWithValue("@" & sVariableName, os.EditSequence)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "TxnNumber"
                        If os.TxnNumber <> "" Then
                            ' A TxnNumber that Int32.Parse rejects throws here, before its column
                            ' or placeholder is appended, and no row is inserted for this check.
                            .Parameters.AddWithValue("@" & sVariableName, Int32.Parse(os.TxnNumber))
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "AccountRef_ListID"
                        If os.AccountRef_ListID <> "" Then
                            ' The account reference pair is written column by column. An empty
                            ' half leaves its column to the table default or Null.
                            .Parameters.AddWithValue("@" & sVariableName, os.AccountRef_ListID)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "AccountRef_FullName"
                        If os.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.AccountRef_FullName)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "PayeeEntityRef_ListID"
                        If os.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.PayeeEntityRef_ListID)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "PayeeEntityRef_FullName"
                        If os.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.PayeeEntityRef_FullName)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "RefNumber"
                        If os.RefNumber <> "" Then
                            ' RefNumber is stored as text, so its exact characters, leading zeros
                            ' included, reach the new row.
                            .Parameters.AddWithValue("@" & sVariableName, os.RefNumber)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "TxnDate"
                        If os.TxnDate <> "" Then
                            ' TxnDate is read with the current culture here as well. The same text
                            ' can convert differently on machines with different regional
                            ' settings.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDateTime(os.TxnDate))
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Amount"
                        If os.Amount <> "" Then
                            ' Amount is read with the invariant culture, so "12.50" becomes 12.5
                            ' and binds as a Decimal.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(os.Amount, System.Globalization.CultureInfo.InvariantCulture))
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "CurrencyRef_ListID"
                        If os.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.CurrencyRef_ListID)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "CurrencyRef_FullName"
                        If os.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.CurrencyRef_FullName)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "ExchangeRate"
                        If os.ExchangeRate <> "" Then
                            ' ExchangeRate uses the same invariant decimal reading as Amount. A
                            ' value in exponent form throws and drops the insert.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(os.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "AmountInHomeCurrency"
                        If os.AmountInHomeCurrency <> "" Then
                            ' AmountInHomeCurrency is stored as converted, without any check
                            ' against Amount or ExchangeRate.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(os.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Memo"
                        If os.Memo <> "" Then
                            ' The same bracket and Foo-prefix rule as in the update applies here.
                            ' Both the column list and the placeholder list must use it.
                            .Parameters.AddWithValue("@Foo" & sVariableName, os.Memo)
                            ' The bracket appears only on the column side, ",[Memo]", while the
                            ' placeholder side gains ",@FooMemo".
                            s1 = s1 & ",[" & sVariableName & "]"
                            sValue = sValue & ",@Foo" & sVariableName
                        End If

                        sVariableName = "Address_Addr1"
                        If os.Address_Addr1 <> "" Then
                            ' The insert lists the address fields in the same order as the update.
                            ' The two statements do not depend on each other's order, since each
                            ' has its own parameter list.
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Addr1)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Address_Addr2"
                        If os.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Addr2)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Address_Addr3"
                        If os.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Addr3)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Address_Addr4"
                        If os.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Addr4)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Address_Addr5"
                        If os.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Addr5)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Address_City"
                        If os.Address_City <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_City)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Address_State"
                        If os.Address_State <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_State)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Address_PostalCode"
                        If os.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_PostalCode)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Address_Country"
                        If os.Address_Country <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Country)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "Address_Note"
                        If os.Address_Note <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.Address_Note)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "IsToBePrinted"
                        If os.IsToBePrinted <> "" Then
                            ' IsToBePrinted is converted with Convert.ToBoolean, so only
                            ' true/false text, in any case, is accepted.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToBoolean(os.IsToBePrinted))
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "IsTaxIncluded"
                        If os.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded follows the same true/false rule, and a failure here
                            ' also drops the whole insert.
                            .Parameters.AddWithValue("@" & sVariableName, Convert.ToBoolean(os.IsTaxIncluded))
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "SalesTaxCodeRef_ListID"
                        If os.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.SalesTaxCodeRef_ListID)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "SalesTaxCodeRef_FullName"
                        If os.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.SalesTaxCodeRef_FullName)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "ExternalGUID"
                        If os.ExternalGUID <> "" Then
                            ' ExternalGUID is stored as text, unchanged.
                            .Parameters.AddWithValue("@" & sVariableName, os.ExternalGUID)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        sVariableName = "UserData"
                        ' UserData is the last column added to both lists. A new column belongs
                        ' before the two lists are joined into sInsert below, and must be appended
                        ' to both.
                        If os.UserData <> "" Then
                            .Parameters.AddWithValue("@" & sVariableName, os.UserData)
                            s1 = s1 & "," & sVariableName
                            sValue = sValue & ",@" & sVariableName
                        End If

                        ' With only TxnID and Amount set, this produces "INSERT INTO [check] (
                        ' TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        sInsert = sInsert & s1 & " ) VALUES ( " & sValue & " )"

                        ' The connection is attached only now, after the column list, the
                        ' placeholder list and the parameters are complete.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' The full INSERT text is set once, with every placeholder in the order of
                        ' the AddWithValue calls above.
                        .CommandText = sInsert
                    End With
                    ' The insert runs when the lookup found no row, or when the lookup did not run
                    ' and iRow was not above 0.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' gRowsAdded, like gRowsUpdated, moves only after the statement has run
                    ' without an exception.
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Concatenating a Nothing TxnID gives "", so the log line still forms. The entry
                ' holds the statement text and the exception message.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The message joins the check's TxnID, the statement text and the exception
                ' message. When a conversion throws mid-build, sInsert holds only the fragments
                ' appended before the failing field, so the log shows where building stopped.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & os.TxnID & ". " & sInsert & " " & ex.Message, gMyName, False)
                ' The failure is also recorded through NewError against TableNameQB and the
                ' check's TxnID, and then the loop continues with the next check.
                NewError(TableNameQB, "Populating Access", ex.Message, os.TxnID)
            End Try
        Next

#Region "Sub-Tables"
        ' Sub-tables are written only when this flag is set. Each child kind gets its own pass
        ' over all checks, in this order: linked transactions, expense lines, item lines, item
        ' group lines. Every pass visits each check in the list, including checks whose own row
        ' failed above.
        If gSupportSubTablesPopulate = True Then
            'linkedTxnList
            For Each os As Check In _checkList
                ' A check with an empty list only gets the delete in the Else branch. Child rows
                ' stored for it earlier are therefore removed from the table.
                If os.linkedTxnList.Count > 0 Then
                    ' Cancel is tested once per check that has child rows, not once per child row.
                    ' A long list for one check runs to its end before the next test.
                    If gCancel Then
                        ' CancelEvent is raised and the method ends. The remaining checks of this
                        ' pass and every later pass are skipped.
                        RaiseEvent CancelEvent()
                        ' The cancel test comes before the delete, so the current check's linked
                        ' rows are still in the table when the method leaves.
                        Exit Sub
                    End If
                    ' The delete runs before the inserts, so running the same checks again
                    ' replaces their linked rows instead of adding copies. It sits outside the Try
                    ' below, so an exception from it is not caught in this method.
                    DeleteChildRecordFromDB("linkedtxnret", os.TxnID)

                    ' StatusEvent is raised once for each check that has linked entries. A list
                    ' with 50 such checks raises it 50 times.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' iCount and iTotal restart for each check, so progress here reports the
                    ' position within one check's list, for example 3 of 5, not within the whole
                    ' job.
                    Dim iCount As Long = 0
                    ' iTotal is this check's list size, read once before the inner loop starts.
                    Dim iTotal As Long = os.linkedTxnList.Count
                    ' Each linked entry gets its own Try and its own command, built from scratch.
                    For Each oLinked As LinkedTxn In os.linkedTxnList
                        Try
                            ' iCount goes up before anything that can throw, so a row that later
                            ' fails still counts. The second of three rows reports 2 of 3 whether
                            ' or not it is stored.
                            iCount = iCount + 1
                            RaiseEvent RecordEvent(iCount, iTotal)

                            ' s1 and sValue are emptied for each row. Without this, the previous
                            ' row's columns would sit in front of this row's.
                            s1 = ""
                            sValue = ""
                            ' sInsert is reset too, so the log for a failing row never shows a
                            ' previous row's text.
                            sInsert = "INSERT INTO linkedtxnret ( "

                            ' The command for this row is disposed after it runs, or in the Catch
                            ' if anything throws first.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' This TxnID comes from the linked entry, not from the parent
                                ' check, and opens both lists without a comma.
                                sVariableName = "TxnID"
                                If oLinked.TxnID <> "" Then
                                    ' The linked TxnID is bound as text, exactly as held in the
                                    ' entry.
                                    .Parameters.AddWithValue("@" & sVariableName, oLinked.TxnID)
                                    s1 = s1 & sVariableName
                                    sValue = sValue & "@" & sVariableName
                                End If

                                sVariableName = "TxnType"
                                If oLinked.TxnType <> "" Then
                                    ' TxnType is stored as text, with no check of its value.
                                    .Parameters.AddWithValue("@" & sVariableName, oLinked.TxnType)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "TxnDate"
                                If oLinked.TxnDate <> "" Then
                                    ' The linked TxnDate uses the current-culture conversion, like
                                    ' the check's own dates. A failure drops only this linked row.
                                    .Parameters.AddWithValue("@" & sVariableName, Convert.ToDateTime(oLinked.TxnDate))
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "RefNumber"
                                If oLinked.RefNumber <> "" Then
                                    ' RefNumber is stored as text, so leading zeros are kept.
                                    .Parameters.AddWithValue("@" & sVariableName, oLinked.RefNumber)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "LinkType"
                                If oLinked.LinkType <> "" Then
                                    ' LinkType is stored as text, exactly as received.
                                    .Parameters.AddWithValue("@" & sVariableName, oLinked.LinkType)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "Amount"
                                If oLinked.Amount <> "" Then
                                    ' The linked Amount is read with the invariant culture, so
                                    ' "99.95" becomes 99.95 whatever the process culture.
                                    .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(oLinked.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                ' PARENT_IDKEY is stored as the linked entry holds it. This code
                                ' does not fill it in from os.TxnID.
                                sVariableName = "PARENT_IDKEY"
                                If oLinked.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oLinked.PARENT_IDKEY)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SeqNum"
                                ' CStr turns SeqNum into text before the empty test, and
                                ' Int32.Parse reads that text. SeqNum must hold a whole number in
                                ' Int32 range, or the row is dropped.
                                If CStr(oLinked.SeqNum) <> "" Then
                                    ' A SeqNum of 3 binds as the Int32 3. A value outside Int32
                                    ' range throws OverflowException and drops the row.
                                    .Parameters.AddWithValue("@" & sVariableName, Int32.Parse(oLinked.SeqNum))
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                ' With TxnID, TxnType and SeqNum set, this gives "INSERT INTO
                                ' linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES (
                                ' @TxnID,@TxnType,@SeqNum )".
                                sInsert = sInsert & s1 & " ) VALUES ( " & sValue & " )"

                                ' The connection is attached only after every parameter has been
                                ' added.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sInsert
                            End With
                            ' A failing linked row is logged and skipped, and the remaining rows
                            ' of the same check are still inserted.
                            commandAccess.ExecuteNonQuery()
                            ' Each successful row's command is disposed here, before the next row
                            ' creates its own.
                            commandAccess.Dispose()

                        Catch ex As Exception
                            ' The command disposed here is the one for this row, which had not
                            ' reached its own Dispose when the exception occurred.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            ' The log and NewError use the linked entry's TxnID, not the parent
                            ' check's.
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & oLinked.TxnID & ". " & sInsert & " " & ex.Message, gMyName, False)
                            NewError("LinkedTxn", "Populating Access", ex.Message, oLinked.TxnID)
                        End Try
                    Next
                Else
                    ' A check with no linked entries still has its linked rows deleted. This
                    ' delete is not preceded by a gCancel test.
                    DeleteChildRecordFromDB("linkedtxnret", os.TxnID)
                End If

            Next os
            ' This pass starts only after linked rows have been handled for every check in the
            ' list.
            For Each os As Check In _checkList
                ' Each check's expenseLineRetList must be an existing list, empty or not. This
                ' Count test sits outside any Try.
                If os.expenseLineRetList.Count > 0 Then
                    ' A cancel here leaves linked rows already replaced for every check. The
                    ' expense, item and group rows of this check and every later one stay as they
                    ' were.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' Exit Sub ends the method here, so the item and item group passes do not
                        ' run.
                        Exit Sub
                    End If
                    ' Expense lines are replaced per check, in the same way as linked rows: delete
                    ' first, then insert each line.
                    DeleteChildRecordFromDB("expenselineret", os.TxnID)

                    ' The status text changes to the expense table name, so a listener can tell
                    ' which pass is running.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' Progress again restarts for each check and counts only its expense lines.
                    Dim iCount As Long = 0
                    ' iTotal is the number of expense lines on this check, not the number of
                    ' checks.
                    Dim iTotal As Long = os.expenseLineRetList.Count
                    For Each oExpenseLineRet As ExpenseLineRet In os.expenseLineRetList
                        Try
                            iCount = iCount + 1
                            ' With four expense lines, RecordEvent reports 1 of 4 through 4 of 4
                            ' for this check, then starts again at 1 for the next check that has
                            ' lines.
                            RaiseEvent RecordEvent(iCount, iTotal)

                            ' s1 and sValue start empty for each expense line.
                            s1 = ""
                            sValue = ""
                            ' sInsert is reset per line, so the log shows only the failing line's
                            ' statement.
                            sInsert = "INSERT INTO expenselineret ( "

                            ' A new command is created per expense line and disposed after it
                            ' runs.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a leading comma. Each column
                                ' after it starts with one.
                                sVariableName = "TxnLineID"
                                If oExpenseLineRet.TxnLineID <> "" Then
                                    ' TxnLineID is bound as text and is the first column when
                                    ' present.
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.TxnLineID)
                                    ' This block appends the literal "TxnLineID" rather than
                                    ' sVariableName, but the two hold the same text here.
                                    s1 = s1 & "TxnLineID"
                                    sValue = sValue & "@" & sVariableName
                                End If

                                sVariableName = "AccountRef_ListID"
                                If oExpenseLineRet.AccountRef_ListID <> "" Then
                                    ' The expense account reference pair is bound as text; each
                                    ' half is skipped on its own when empty.
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.AccountRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "AccountRef_FullName"
                                If oExpenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.AccountRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "Amount"
                                If oExpenseLineRet.Amount <> "" Then
                                    ' The expense amount is converted with the invariant culture.
                                    .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(oExpenseLineRet.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    ' With Amount "250.00", the lists gain ",Amount" and
                                    ' ",@Amount" and a Decimal parameter holding 250.00.
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "Memo"
                                If oExpenseLineRet.Memo <> "" Then
                                    ' Memo uses the bracketed column "[Memo]" and the placeholder
                                    ' "@FooMemo", as in the check's own insert.
                                    .Parameters.AddWithValue("@Foo" & sVariableName, oExpenseLineRet.Memo)
                                    s1 = s1 & ",[" & sVariableName & "]"
                                    sValue = sValue & ",@Foo" & sVariableName
                                End If

                                sVariableName = "CustomerRef_ListID"
                                If oExpenseLineRet.CustomerRef_ListID <> "" Then
                                    ' The customer reference pair is stored as text.
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomerRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomerRef_FullName"
                                If oExpenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomerRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "ClassRef_ListID"
                                If oExpenseLineRet.ClassRef_ListID <> "" Then
                                    ' The class reference pair is stored as text.
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.ClassRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "ClassRef_FullName"
                                If oExpenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.ClassRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SalesTaxCodeRef_ListID"
                                If oExpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The sales tax code reference pair is stored as text.
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.SalesTaxCodeRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SalesTaxCodeRef_FullName"
                                If oExpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.SalesTaxCodeRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "BillableStatus"
                                If oExpenseLineRet.BillableStatus <> "" Then
                                    ' BillableStatus is stored as text. Its value is not checked
                                    ' here.
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.BillableStatus)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SalesRepRef_ListID"
                                If oExpenseLineRet.SalesRepRef_ListID <> "" Then
                                    ' The sales rep reference pair is stored as text.
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.SalesRepRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SalesRepRef_FullName"
                                If oExpenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.SalesRepRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                ' CustomField1 through CustomField15 are stored as text, with no
                                ' conversion, so they cannot raise a format error.
                                sVariableName = "CustomField1"
                                If oExpenseLineRet.CustomField1 <> "" Then
                                    ' CustomField1 opens the run of fifteen custom fields. Each
                                    ' one is skipped on its own when empty, so a row can store
                                    ' CustomField3 and CustomField9 with nothing in between.
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField1)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField2"
                                If oExpenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField2)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField3"
                                If oExpenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField3)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField4"
                                If oExpenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField4)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField5"
                                If oExpenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField5)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField6"
                                If oExpenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField6)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField7"
                                If oExpenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField7)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField8"
                                If oExpenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField8)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField9"
                                If oExpenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField9)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField10"
                                If oExpenseLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField10)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField11"
                                If oExpenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField11)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField12"
                                If oExpenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField12)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField13"
                                If oExpenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField13)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField14"
                                If oExpenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField14)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField15"
                                If oExpenseLineRet.CustomField15 <> "" Then
                                    ' CustomField15 closes the custom field run. A new custom
                                    ' field added after it must also be appended to s1 and sValue
                                    ' in the same block.
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.CustomField15)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "PARENT_IDKEY"
                                If oExpenseLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is stored as the expense line holds it. This
                                    ' code does not fill it in from the check.
                                    .Parameters.AddWithValue("@" & sVariableName, oExpenseLineRet.PARENT_IDKEY)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SeqNum"
                                If CStr(oExpenseLineRet.SeqNum) <> "" Then
                                    ' SeqNum must parse as a whole number in Int32 range, or the
                                    ' expense line is dropped.
                                    .Parameters.AddWithValue("@" & sVariableName, Int32.Parse(oExpenseLineRet.SeqNum))
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                ' With TxnLineID, Amount and SeqNum set, this gives "INSERT INTO
                                ' expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@SeqNum )".
                                sInsert = sInsert & s1 & " ) VALUES ( " & sValue & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sInsert
                            End With
                            ' An expense line insert that throws is logged, and the loop goes on
                            ' with the next line of the same check.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Catch ex As Exception
                            ' The Catch disposes the failing line's command.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            ' Expense rows are logged and reported by TxnLineID, because each row
                            ' is keyed by its line rather than by the check.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & oExpenseLineRet.TxnLineID & ". " & sInsert & " " & ex.Message, gMyName, False)
                            ' NewError receives "ExpenseLineRet" as its table label here, where
                            ' the check loop passed TableNameQB.
                            NewError("ExpenseLineRet", "Populating Access", ex.Message, oExpenseLineRet.TxnLineID)
                        End Try
                    Next
                Else
                    ' A check with no expense lines still has its expense rows deleted, with no
                    ' cancel test first.
                    DeleteChildRecordFromDB("expenselineret", os.TxnID)
                End If

            Next os
            ' Item lines are handled only after the linked and expense passes have finished for
            ' every check.
            For Each os As Check In _checkList
                ' itemLineRetList must be an existing list for every check, since this Count test
                ' sits outside any Try.
                If os.itemLineRetList.Count > 0 Then
                    ' A cancel here leaves linked and expense rows replaced for every check. Item
                    ' and group rows from this check on keep their old contents.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' Exit Sub ends the method, so the item group pass does not run.
                        Exit Sub
                    End If
                    ' This delete is keyed by the check's TxnID. The item group pass below deletes
                    ' item lines again, keyed by each group's TxnLineID.
                    DeleteChildRecordFromDB("itemlineret", os.TxnID)

                    ' The status text changes to the item line table name for the whole of this
                    ' pass.
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim iCount As Long = 0
                    ' iTotal counts this check's top-level item lines only. Lines nested in groups
                    ' are not included.
                    Dim iTotal As Long = os.itemLineRetList.Count
                    For Each oItemLineRet As ItemLineRet In os.itemLineRetList
                        Try
                            iCount = iCount + 1
                            ' Progress restarts at 1 of iTotal for each check that has item lines.
                            RaiseEvent RecordEvent(iCount, iTotal)

                            ' s1 and sValue start empty for each item line.
                            s1 = ""
                            sValue = ""
                            ' sInsert is reset per line, so a failing line's log shows only its
                            ' own statement.
                            sInsert = "INSERT INTO itemlineret ( "

                            ' A new command is created per item line and disposed after it runs.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                sVariableName = "TxnLineID"
                                If oItemLineRet.TxnLineID <> "" Then
                                    ' TxnLineID is bound as text and opens both lists when
                                    ' present.
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.TxnLineID)
                                    s1 = s1 & "TxnLineID"
                                    sValue = sValue & "@" & sVariableName
                                End If

                                sVariableName = "ItemRef_ListID"
                                ' The item reference pair is stored as text.
                                If oItemLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.ItemRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "ItemRef_FullName"
                                If oItemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.ItemRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SalesRepRef_ListID"
                                ' The sales rep reference pair is stored as text.
                                If oItemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.SalesRepRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SalesRepRef_FullName"
                                If oItemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.SalesRepRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "InvSiteRef_ListID"
                                ' The inventory site reference pair is stored as text.
                                If oItemLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.InvSiteRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "InvSiteRef_FullName"
                                If oItemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.InvSiteRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "InvSiteLocRef_ListID"
                                ' The site location reference pair is stored as text.
                                If oItemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.InvSiteLocRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "InvSiteLocRef_FullName"
                                If oItemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.InvSiteLocRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SerialNumber"
                                ' SerialNumber is stored as text, so leading zeros and letters are
                                ' kept.
                                If oItemLineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.SerialNumber)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "LotNumber"
                                ' LotNumber is stored as text, exactly as received.
                                If oItemLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.LotNumber)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                ' Desc is bracketed because DESC is a reserved sort keyword in
                                ' SQL. Its parameter uses the Foo prefix in both places, as Memo
                                ' does.
                                sVariableName = "Desc"
                                If oItemLineRet.Desc <> "" Then
                                    ' With a description set, the lists gain ",[Desc]" and
                                    ' ",@FooDesc" and the parameter carries the name @FooDesc.
                                    .Parameters.AddWithValue("@Foo" & sVariableName, oItemLineRet.Desc)
                                    s1 = s1 & ",[" & sVariableName & "]"
                                    sValue = sValue & ",@Foo" & sVariableName
                                End If

                                sVariableName = "Quantity"
                                If oItemLineRet.Quantity <> "" Then
                                    ' Quantity is converted as a decimal, so a fractional quantity
                                    ' such as 2.5 is kept as it is.
                                    .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(oItemLineRet.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                    ' With Quantity "2.5", a Decimal parameter holding 2.5 is
                                    ' added and the lists gain ",Quantity" and ",@Quantity".
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "UnitOfMeasure"
                                ' UnitOfMeasure is stored as text.
                                If oItemLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.UnitOfMeasure)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "OverrideUOMSetRef_ListID"
                                ' The override unit set reference pair is stored as text.
                                If oItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.OverrideUOMSetRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "OverrideUOMSetRef_FullName"
                                If oItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.OverrideUOMSetRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "Cost"
                                ' Cost is read with the invariant culture, so "0.75" binds as the
                                ' Decimal 0.75. A comma is taken as a group separator.
                                If oItemLineRet.Cost <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(oItemLineRet.Cost, System.Globalization.CultureInfo.InvariantCulture))
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "Amount"
                                ' Amount is converted separately from Cost and Quantity, and no
                                ' product of the two is checked against it.
                                If oItemLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(oItemLineRet.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomerRef_ListID"
                                ' The customer reference pair is stored as text.
                                If oItemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomerRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomerRef_FullName"
                                If oItemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomerRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "ClassRef_ListID"
                                ' The class reference pair is stored as text.
                                If oItemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.ClassRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "ClassRef_FullName"
                                If oItemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.ClassRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SalesTaxCodeRef_ListID"
                                ' The sales tax code reference pair is stored as text.
                                If oItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.SalesTaxCodeRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SalesTaxCodeRef_FullName"
                                If oItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.SalesTaxCodeRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "BillableStatus"
                                ' BillableStatus is stored as text. Its value is not checked here.
                                If oItemLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.BillableStatus)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "LinkedTxnID"
                                ' LinkedTxnID is stored as text. This code does not look up
                                ' whether that transaction exists.
                                If oItemLineRet.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.LinkedTxnID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "LinkedTxnLineID"
                                ' LinkedTxnLineID is stored as text, with no lookup.
                                If oItemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.LinkedTxnLineID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField1"
                                ' The fifteen custom fields are stored as text, each skipped on
                                ' its own when empty, in the same order as for expense lines.
                                If oItemLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField1)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField2"
                                If oItemLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField2)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField3"
                                If oItemLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField3)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField4"
                                If oItemLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField4)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField5"
                                If oItemLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField5)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField6"
                                If oItemLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField6)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField7"
                                If oItemLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField7)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField8"
                                If oItemLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField8)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField9"
                                If oItemLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField9)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField10"
                                If oItemLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField10)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField11"
                                If oItemLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField11)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField12"
                                If oItemLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField12)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField13"
                                If oItemLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField13)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField14"
                                If oItemLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField14)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField15"
                                If oItemLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.CustomField15)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "PARENT_IDKEY"
                                ' PARENT_IDKEY is stored as the item line holds it, without
                                ' reference to os.TxnID.
                                If oItemLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.PARENT_IDKEY)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                ' GroupPARENT_IDKEY is written whenever it is present, the same
                                ' way as for the lines nested in a group below.
                                sVariableName = "GroupPARENT_IDKEY"
                                If oItemLineRet.GroupPARENT_IDKEY <> "" Then
                                    ' With GroupPARENT_IDKEY present, the lists gain
                                    ' ",GroupPARENT_IDKEY" and ",@GroupPARENT_IDKEY".
                                    .Parameters.AddWithValue("@" & sVariableName, oItemLineRet.GroupPARENT_IDKEY)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SeqNum"
                                ' SeqNum must parse as a whole number in Int32 range, or the item
                                ' line is dropped.
                                If CStr(oItemLineRet.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, Int32.Parse(oItemLineRet.SeqNum))
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                ' With TxnLineID, Quantity and SeqNum set, this gives "INSERT INTO
                                ' itemlineret ( TxnLineID,Quantity,SeqNum ) VALUES (
                                ' @TxnLineID,@Quantity,@SeqNum )".
                                sInsert = sInsert & s1 & " ) VALUES ( " & sValue & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sInsert
                            End With
                            ' A failing item line is logged, and the loop goes on with the next
                            ' line of the same check.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Catch ex As Exception
                            ' The Catch disposes the failing line's command. The log and NewError
                            ' below use the line's TxnLineID.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & oItemLineRet.TxnLineID & ". " & sInsert & " " & ex.Message, gMyName, False)
                            ' NewError receives "ItemLineRet" as its table label.
                            NewError("ItemLineRet", "Populating Access", ex.Message, oItemLineRet.TxnLineID)
                        End Try
                    Next
                Else
                    ' A check with no top-level item lines still has its item line rows deleted by
                    ' its TxnID, with no cancel test first.
                    DeleteChildRecordFromDB("itemlineret", os.TxnID)
                End If

            Next os
            ' Item groups come last, after every check's item lines have been written.
            For Each os As Check In _checkList
                ' itemGroupLineRetList must be an existing list for every check, since this Count
                ' test sits outside any Try.
                If os.itemGroupLineRetList.Count > 0 Then
                    ' A cancel here leaves every earlier pass complete for all checks. Only group
                    ' rows, and lines nested in groups, from this check on are left untouched.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' This is the last pass, so Exit Sub here skips only the remaining checks'
                        ' groups.
                        Exit Sub
                    End If
                    ' Group rows are replaced per check before any group or nested line is
                    ' inserted.
                    DeleteChildRecordFromDB("itemgrouplineret", os.TxnID)

                    ' The status text changes to the item group name for this pass.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim iCount As Long = 0
                    ' iTotal is the number of groups on this check. Nested lines are not counted.
                    Dim iTotal As Long = os.itemGroupLineRetList.Count
                    ' Each group row and its nested item lines share one Try. A failure anywhere
                    ' in a group skips the rest of that group and moves to the next group.
                    For Each oItemGroupLineRet As ItemGroupLineRet In os.itemGroupLineRetList
                        ' The Try wraps the group insert, the nested delete and every nested
                        ' insert.
                        Try
                            iCount = iCount + 1
                            ' With three groups, progress reports 1 of 3 through 3 of 3. Nested
                            ' lines raise no progress of their own.
                            RaiseEvent RecordEvent(iCount, iTotal)

                            ' s1 and sValue start empty for the group row.
                            s1 = ""
                            sValue = ""
                            ' Group rows use their own column set: TotalAmount in place of Cost
                            ' and Amount, and no serial, lot, site or billing columns.
                            sInsert = "INSERT INTO itemgrouplineret ( "

                            ' The group row gets its own command, disposed once the group insert
                            ' has run.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                sVariableName = "TxnLineID"
                                ' TxnLineID opens both lists when present, as in the other child
                                ' tables.
                                If oItemGroupLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.TxnLineID)
                                    s1 = s1 & "TxnLineID"
                                    sValue = sValue & "@" & sVariableName
                                End If

                                sVariableName = "ItemRef_ListID"
                                ' The item reference pair of the group row is stored as text.
                                If oItemGroupLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.ItemRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "ItemRef_FullName"
                                If oItemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.ItemRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "ItemGroupRef_ListID"
                                ' The item group reference pair is stored as text and exists only
                                ' on group rows.
                                If oItemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.ItemGroupRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "ItemGroupRef_FullName"
                                If oItemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.ItemGroupRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "Desc"
                                ' Desc uses "[Desc]" and "@FooDesc" here as well.
                                If oItemGroupLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@Foo" & sVariableName, oItemGroupLineRet.Desc)
                                    s1 = s1 & ",[" & sVariableName & "]"
                                    sValue = sValue & ",@Foo" & sVariableName
                                End If

                                sVariableName = "Quantity"
                                ' The group Quantity is read as an invariant-culture decimal.
                                If oItemGroupLineRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(oItemGroupLineRet.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "UnitOfMeasure"
                                ' UnitOfMeasure is stored as text.
                                If oItemGroupLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.UnitOfMeasure)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "OverrideUOMSetRef_ListID"
                                ' The override unit set reference pair is stored as text.
                                If oItemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.OverrideUOMSetRef_ListID)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "OverrideUOMSetRef_FullName"
                                If oItemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.OverrideUOMSetRef_FullName)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "TotalAmount"
                                If oItemGroupLineRet.TotalAmount <> "" Then
                                    ' TotalAmount is converted like the other amounts and follows
                                    ' the same culture rule.
                                    .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(oItemGroupLineRet.TotalAmount, System.Globalization.CultureInfo.InvariantCulture))
                                    ' With TotalAmount "300.00", the lists gain ",TotalAmount" and
                                    ' ",@TotalAmount" and a Decimal parameter holding 300.00.
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField1"
                                ' The fifteen custom fields on group rows follow the same
                                ' text-only rule as on item and expense lines.
                                If oItemGroupLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField1)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField2"
                                If oItemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField2)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField3"
                                If oItemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField3)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField4"
                                If oItemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField4)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField5"
                                If oItemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField5)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField6"
                                If oItemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField6)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField7"
                                If oItemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField7)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField8"
                                If oItemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField8)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField9"
                                If oItemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField9)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField10"
                                If oItemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField10)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField11"
                                If oItemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField11)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField12"
                                If oItemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField12)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField13"
                                If oItemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField13)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField14"
                                If oItemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField14)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "CustomField15"
                                If oItemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.CustomField15)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "PARENT_IDKEY"
                                ' Group rows have PARENT_IDKEY but no GroupPARENT_IDKEY column.
                                ' That column appears only on item lines.
                                If oItemGroupLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, oItemGroupLineRet.PARENT_IDKEY)
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                sVariableName = "SeqNum"
                                ' SeqNum must parse as a whole number in Int32 range, or the group
                                ' and all its nested lines are skipped.
                                If CStr(oItemGroupLineRet.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@" & sVariableName, Int32.Parse(oItemGroupLineRet.SeqNum))
                                    s1 = s1 & "," & sVariableName
                                    sValue = sValue & ",@" & sVariableName
                                End If

                                ' With TxnLineID, TotalAmount and SeqNum set, this gives "INSERT
                                ' INTO itemgrouplineret ( TxnLineID,TotalAmount,SeqNum ) VALUES (
                                ' @TxnLineID,@TotalAmount,@SeqNum )".
                                sInsert = sInsert & s1 & " ) VALUES ( " & sValue & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sInsert
                            End With
                            ' If the group insert throws, control goes straight to the Catch, so
                            ' neither the nested delete nor any nested insert runs for this group.
                            commandAccess.ExecuteNonQuery()
                            ' The group command is disposed before the nested lines create their
                            ' own commands in the same variable.
                            commandAccess.Dispose()

                            ' After the group row is written, the item lines nested in it are
                            ' replaced. This delete is keyed by the group's TxnLineID, not the
                            ' check's TxnID. It runs only if the group insert succeeded, since an
                            ' exception jumps straight to the Catch.
                            DeleteChildRecordFromDB("itemlineret", oItemGroupLineRet.TxnLineID)
                            ' The nested lines run inside the group's Try. The first one that
                            ' throws stops the rest of that group's nested lines. No RecordEvent
                            ' is raised for them, so progress counts groups only.
                            For Each oItemLine As ItemLineRet In oItemGroupLineRet.itemLineRetList
                                ' Resetting the shared strings here means sInsert no longer holds
                                ' the group statement once the first nested line begins.
                                s1 = ""
                                sValue = ""
                                ' Nested lines go to the same itemlineret table as the top-level
                                ' item lines of the earlier pass.
                                sInsert = "INSERT INTO itemlineret ( "

                                ' Each nested line gets its own command, disposed after it runs.
                                commandAccess = New OleDbCommand()
                                With commandAccess
                                    .Parameters.Clear()

                                    sVariableName = "TxnLineID"
                                    ' Nested lines are written to itemlineret with the same column
                                    ' set as the top-level item line pass. A column change made in
                                    ' one place must be made in the other.
                                    If oItemLine.TxnLineID <> "" Then
                                        ' The nested TxnLineID opens both lists when present.
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.TxnLineID)
                                        s1 = s1 & "TxnLineID"
                                        sValue = sValue & "@" & sVariableName
                                    End If

                                    sVariableName = "ItemRef_ListID"
                                    If oItemLine.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.ItemRef_ListID)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "ItemRef_FullName"
                                    If oItemLine.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.ItemRef_FullName)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "SalesRepRef_ListID"
                                    If oItemLine.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.SalesRepRef_ListID)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "SalesRepRef_FullName"
                                    If oItemLine.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.SalesRepRef_FullName)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "InvSiteRef_ListID"
                                    If oItemLine.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.InvSiteRef_ListID)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "InvSiteRef_FullName"
                                    If oItemLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.InvSiteRef_FullName)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "InvSiteLocRef_ListID"
                                    If oItemLine.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.InvSiteLocRef_ListID)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "InvSiteLocRef_FullName"
                                    If oItemLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.InvSiteLocRef_FullName)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "SerialNumber"
                                    If oItemLine.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.SerialNumber)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "LotNumber"
                                    If oItemLine.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.LotNumber)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "Desc"
                                    If oItemLine.Desc <> "" Then
                                        ' Desc on a nested line uses "[Desc]" and "@FooDesc", as
                                        ' on top-level lines.
                                        .Parameters.AddWithValue("@Foo" & sVariableName, oItemLine.Desc)
                                        s1 = s1 & ",[" & sVariableName & "]"
                                        sValue = sValue & ",@Foo" & sVariableName
                                    End If

                                    sVariableName = "Quantity"
                                    If oItemLine.Quantity <> "" Then
                                        ' Quantity on a nested line is read as an
                                        ' invariant-culture decimal.
                                        .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(oItemLine.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "UnitOfMeasure"
                                    If oItemLine.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.UnitOfMeasure)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "OverrideUOMSetRef_ListID"
                                    If oItemLine.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.OverrideUOMSetRef_ListID)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "OverrideUOMSetRef_FullName"
                                    If oItemLine.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.OverrideUOMSetRef_FullName)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "Cost"
                                    If oItemLine.Cost <> "" Then
                                        ' Cost on a nested line uses the same invariant decimal
                                        ' reading as on top-level lines.
                                        .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(oItemLine.Cost, System.Globalization.CultureInfo.InvariantCulture))
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "Amount"
                                    If oItemLine.Amount <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, Convert.ToDecimal(oItemLine.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomerRef_ListID"
                                    If oItemLine.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomerRef_ListID)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomerRef_FullName"
                                    If oItemLine.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomerRef_FullName)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "ClassRef_ListID"
                                    If oItemLine.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.ClassRef_ListID)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "ClassRef_FullName"
                                    If oItemLine.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.ClassRef_FullName)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "SalesTaxCodeRef_ListID"
                                    If oItemLine.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.SalesTaxCodeRef_ListID)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "SalesTaxCodeRef_FullName"
                                    If oItemLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.SalesTaxCodeRef_FullName)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "BillableStatus"
                                    If oItemLine.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.BillableStatus)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "LinkedTxnID"
                                    If oItemLine.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.LinkedTxnID)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "LinkedTxnLineID"
                                    If oItemLine.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.LinkedTxnLineID)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField1"
                                    ' The nested lines' custom fields run from CustomField1 to
                                    ' CustomField15 in the same order as the top-level pass.
                                    If oItemLine.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField1)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField2"
                                    If oItemLine.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField2)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField3"
                                    If oItemLine.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField3)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField4"
                                    If oItemLine.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField4)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField5"
                                    If oItemLine.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField5)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField6"
                                    If oItemLine.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField6)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField7"
                                    If oItemLine.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField7)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField8"
                                    If oItemLine.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField8)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField9"
                                    If oItemLine.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField9)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField10"
                                    If oItemLine.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField10)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField11"
                                    If oItemLine.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField11)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField12"
                                    If oItemLine.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField12)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField13"
                                    If oItemLine.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField13)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField14"
                                    If oItemLine.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField14)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "CustomField15"
                                    If oItemLine.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.CustomField15)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "PARENT_IDKEY"
                                    If oItemLine.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY is stored as the nested line holds it. This
                                        ' code does not fill it from the group or the check.
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.PARENT_IDKEY)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "GroupPARENT_IDKEY"
                                    If oItemLine.GroupPARENT_IDKEY <> "" Then
                                        ' GroupPARENT_IDKEY is stored as the nested line holds it.
                                        ' This code does not fill it from the group's TxnLineID.
                                        .Parameters.AddWithValue("@" & sVariableName, oItemLine.GroupPARENT_IDKEY)
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    sVariableName = "SeqNum"
                                    If CStr(oItemLine.SeqNum) <> "" Then
                                        ' A nested SeqNum that fails to parse throws here and
                                        ' skips the rest of this group's nested lines.
                                        .Parameters.AddWithValue("@" & sVariableName, Int32.Parse(oItemLine.SeqNum))
                                        s1 = s1 & "," & sVariableName
                                        sValue = sValue & ",@" & sVariableName
                                    End If

                                    ' The nested statement has the same shape as a top-level item
                                    ' line insert, for example "INSERT INTO itemlineret (
                                    ' TxnLineID,SeqNum ) VALUES ( @TxnLineID,@SeqNum )".
                                    sInsert = sInsert & s1 & " ) VALUES ( " & sValue & " )"

                                    ' The connection is attached after all nested parameters are
                                    ' added, as for every other statement.
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sInsert
                                End With
                                ' A nested line insert that throws skips the remaining nested
                                ' lines of this group and goes to the group's Catch.
                                commandAccess.ExecuteNonQuery()
                                ' Each nested command is disposed before the next nested line
                                ' replaces it in commandAccess.
                                commandAccess.Dispose()
                            Next
                        Catch ex As Exception
                            ' When a nested line failed, the command disposed here is that nested
                            ' line's, not the group's.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            ' The TxnLineID logged here is always the group's, even when a nested
                            ' line failed. In that case sInsert holds the failing nested
                            ' statement.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & oItemGroupLineRet.TxnLineID & ". " & sInsert & " " & ex.Message, gMyName, False)
                            ' NewError receives "ItemGroupLine" and the group's TxnLineID, even
                            ' when the failure came from a nested line.
                            NewError("ItemGroupLine", "Populating Access", ex.Message, oItemGroupLineRet.TxnLineID)
                        End Try
                    Next
                Else
                    ' A check with no groups still has its group rows deleted by its TxnID, with
                    ' no cancel test first.
                    DeleteChildRecordFromDB("itemgrouplineret", os.TxnID)
                End If

            Next os
        End If
#End Region
    End Sub

End Class
