Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports QBNamespace.QBPOSEventArgs
Imports EDI.Constant
Imports DataProcessingBlocks
Imports Enumerations
Imports EDI.DB

Partial Public Class Checks


    ''' <summary>
    ''' Writes each check into the checks table: it updates the row when the count lookup finds the
    ''' TxnID and inserts it otherwise. If gSupportSubTablesPopulate is set, four more passes over
    ''' the same list then write linked transactions, expense lines, item lines and item group
    ''' lines. Every statement runs on its own, and this method opens no transaction. A cancel or an
    ''' exception leaves the rows already written in place.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _checkList As List(Of Check))

        ' insertcommand is shared by every statement in the method and feeds the error log, so it
        ' holds whatever statement was built most recently.
        Dim selectCommand As String = ""
        Dim insertcommand As String = ""
        ' ColCmd collects the comma-separated column names of an INSERT, and ValCmd collects the
        ' matching colon-prefixed placeholders. Both grow inside the same If blocks, so the nth
        ' column, the nth placeholder and the nth parameter added always line up.
        Dim ColCmd As String = ""
        ' For example, a line with only TxnLineID and Amount filled ends with ColCmd as
        ' "TxnLineID,Amount" and ValCmd as ":TxnLineID,:Amount". These two strings are then
        ' wrapped in the INSERT text.
        Dim ValCmd As String = ""
        ' CtrTest is declared outside the loop, so its value carries from one check to the next.
        ' Its Object type is why the later test is late-bound.
        Dim CtrTest As Object = 0

        ' Each check gets its own Try, so one bad record does not stop the run.
        For Each iCheck As Check In _checkList
            ' An Exit Sub taken inside this Try, on the cancel path, leaves the whole method and
            ' not just this check. No child pass runs after a cancel in the check loop.
            Try
                ' StatusEvent is raised once per check, before the cancel test, so the status text
                ' changes even for the check at which a cancel stops the run.
                RaiseEvent StatusEvent("Sending to database: Check")
                ' The counter moves on before the write, so it counts checks attempted, whether
                ' the write then succeeds or fails.
                gRecordSent += 1
                ' RecordEvent reports the running count against gtotalRecord, which this method
                ' reads but never sets. This method never resets gRecordSent, so the count only
                ' grows here.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' gRecordSent has already been advanced and RecordEvent raised for this check, so
                ' after a cancel the count includes one check that was never written. Checks
                ' written earlier stay in the database.
                If gCancel = True Then
                    ' CancelEvent is raised before leaving, so listeners learn of the cancel even
                    ' though the list is only partly processed.
                    RaiseEvent CancelEvent()
                    ' Leaving here also skips the whole gSupportSubTablesPopulate block. No child
                    ' rows are deleted or written for any check, including checks whose own row
                    ' was already written earlier in this loop.
                    Exit Sub
                End If

                ' The count lookup runs only when user-data support is on, there is no append
                ' data or a refresh is writing. The Or is not short-circuiting, but both operands
                ' are plain flag tests.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' Nothing in this method assigns gSupportUserDataField, gAppendData or
                    ' mRefreshing. Within one call, then, the lookup either runs for every check
                    ' or for none, and when it runs CtrTest is always fresh for the current check.
                    selectCommand = "SELECT COUNT(*) FROM checks WHERE TxnID = :TxnID"
                    ' commandOracle and oConnOracle are not declared in this method. The
                    ' connection is used as it is and is never opened or closed here, so it must
                    ' already be open for ExecuteScalar and every later ExecuteNonQuery to
                    ' succeed.
                    commandOracle = New OracleCommand(selectCommand, oConnOracle)
                    ' OracleCommand binds parameters by position unless BindByName is set to True,
                    ' and nothing in this method sets it. So the order of the Parameters.Add calls
                    ' must match the order of the placeholders in the SQL text, and the names do
                    ' not link them. This query has one placeholder, so its order cannot slip;
                    ' every statement built below depends on the rule.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", iCheck.TxnID))
                    ' ExecuteScalar returns the single value of COUNT(*). Any number above zero
                    ' sends the check to the update branch. More than one row with the same TxnID
                    ' still produces one UPDATE, which sets them all.
                    CtrTest = commandOracle.ExecuteScalar
                    ' If ExecuteScalar throws, this Dispose is skipped and the Catch below
                    ' disposes commandOracle instead, so the command is released on both paths.
                    commandOracle.Dispose()
                End If


                ' CtrTest is an Object, so this comparison is late-bound. When the lookup above
                ' did not run, CtrTest still holds the value from the previous check, or 0 before
                ' the first one. If the lookup never runs in a whole run, every check takes the
                ' insert branch.
                If CtrTest > 0 Then
                    ' This prefix must match the search string of the Replace call made after the
                    ' WHERE clause, including its exact case and the trailing space. If the two
                    ' differ, the leading comma left by a missing TimeCreated stays in the SQL.
                    insertcommand = "UPDATE checks Set "
                    ' A new command is built for each statement. commandOracle is reassigned here,
                    ' so it must not be relied on after this point for the count query.
                    commandOracle = New OracleCommand
                    ' Inside the With block, each field's parameter and its SQL fragment are added
                    ' in the same If. This keeps the positional order of parameters equal to the
                    ' order of placeholders in the text.
                    With commandOracle
                        .Parameters.Clear()
                        ' The SET list opens with TimeCreated and has no leading comma. Every
                        ' later clause starts with a comma; a comma left in front when TimeCreated
                        ' is empty is removed once the text is built. Any field added here must
                        ' keep this pattern.
                        If iCheck.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture of the thread. A
                            ' string that carries a UTC offset is shifted to the machine's local
                            ' time before it is stored. A string that cannot be parsed throws,
                            ' which the Catch for this check handles.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(iCheck.TimeCreated)))
                            ' This clause has no leading comma, so it must stay first in the SET
                            ' list. If TimeCreated is empty and TimeModified is filled, the text
                            ' reads "UPDATE checks Set ,TimeModified=:TimeModified" until the
                            ' Replace below removes the comma.
                            insertcommand = insertcommand & "TimeCreated=:TimeCreated"
                        End If
                        ' Each SET clause is added only when the source value is non-empty. A
                        ' field that is blank on this run leaves the stored column as it was,
                        ' instead of clearing it.
                        If iCheck.TimeModified <> "" Then
                            ' TimeModified goes through the same current-culture date parse as
                            ' TimeCreated. A failure here abandons the whole update for this
                            ' check, including the fields already added to the command.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(iCheck.TimeModified)))
                            insertcommand = insertcommand & ",TimeModified=:TimeModified"
                        End If
                        If iCheck.EditSequence <> "" Then
                            ' EditSequence is bound as the raw string with no parsing, so its text
                            ' reaches the database unchanged.
                            .Parameters.Add(New OracleParameter("EditSequence", iCheck.EditSequence))
                            insertcommand = insertcommand & ",EditSequence=:EditSequence"
                        End If
                        If iCheck.TxnNumber <> "" Then
                            ' TxnNumber is also bound as text. Unlike Amount, it is not converted
                            ' to a number in this method.
                            .Parameters.Add(New OracleParameter("TxnNumber", iCheck.TxnNumber))
                            insertcommand = insertcommand & ",TxnNumber=:TxnNumber"
                        End If
                        If iCheck.AccountRef_ListID <> "" Then
                            ' The ListID and FullName of each reference are tested separately. One
                            ' half of a pair can be refreshed while the other keeps its stored
                            ' value.
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", iCheck.AccountRef_ListID))
                            insertcommand = insertcommand & ",AccountRef_ListID=:AccountRef_ListID"
                        End If
                        If iCheck.AccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", iCheck.AccountRef_FullName))
                            insertcommand = insertcommand & ",AccountRef_FullName=:AccountRef_FullName"
                        End If
                        If iCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", iCheck.PayeeEntityRef_ListID))
                            insertcommand = insertcommand & ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                        End If
                        If iCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", iCheck.PayeeEntityRef_FullName))
                            insertcommand = insertcommand & ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                        End If
                        If iCheck.RefNumber <> "" Then
                            ' RefNumber is written as text with no trimming or conversion.
                            .Parameters.Add(New OracleParameter("RefNumber", iCheck.RefNumber))
                            insertcommand = insertcommand & ",RefNumber=:RefNumber"
                        End If
                        If iCheck.TxnDate <> "" Then
                            ' TxnDate is parsed with Convert.ToDateTime like the two time stamps,
                            ' so a date-only string becomes a DateTime whose time part is
                            ' midnight.
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(iCheck.TxnDate)))
                            insertcommand = insertcommand & ",TxnDate=:TxnDate"
                        End If
                        If iCheck.Amount <> "" Then
                            ' Convert.ToDecimal reads the amount with the invariant culture, so a
                            ' dot is always the decimal mark. Text that cannot be parsed throws,
                            ' and the whole check is skipped through the Catch below.
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(iCheck.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                            ' The clause is appended after its parameter, keeping both in the same
                            ' position. If only TimeCreated and Amount are filled, Amount is the
                            ' second parameter and :Amount the second placeholder.
                            insertcommand = insertcommand & ",Amount=:Amount"
                        End If
                        If iCheck.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", iCheck.CurrencyRef_ListID))
                            insertcommand = insertcommand & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If iCheck.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", iCheck.CurrencyRef_FullName))
                            insertcommand = insertcommand & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If iCheck.ExchangeRate <> "" Then
                            ' ExchangeRate uses the same invariant-culture decimal parse as
                            ' Amount. A comma is read as a group separator and not as a decimal
                            ' mark, so "1,5" becomes fifteen, not one and a half.
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(iCheck.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture)))
                            insertcommand = insertcommand & ",ExchangeRate=:ExchangeRate"
                        End If
                        If iCheck.AmountInHomeCurrency <> "" Then
                            ' AmountInHomeCurrency follows the same parse. Each of the three
                            ' decimal fields can fail on its own, and any one failure skips the
                            ' update for the whole check.
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(iCheck.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture)))
                            insertcommand = insertcommand & ",AmountInHomeCurrency=:AmountInHomeCurrency"
                        End If
                        If iCheck.Memo <> "" Then
                            ' Memo is bound as the string received, so line breaks or quotes in it
                            ' need no escaping; the parameter carries them.
                            .Parameters.Add(New OracleParameter("Memo", iCheck.Memo))
                            insertcommand = insertcommand & ",Memo=:Memo"
                        End If
                        If iCheck.Address_Addr1 <> "" Then
                            ' The address lines are independent columns. A check with
                            ' Address_Addr3 filled but Addr1 and Addr2 blank updates only Addr3
                            ' and leaves the other two stored lines as they were.
                            .Parameters.Add(New OracleParameter("Address_Addr1", iCheck.Address_Addr1))
                            insertcommand = insertcommand & ",Address_Addr1=:Address_Addr1"
                        End If
                        If iCheck.Address_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr2", iCheck.Address_Addr2))
                            insertcommand = insertcommand & ",Address_Addr2=:Address_Addr2"
                        End If
                        If iCheck.Address_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr3", iCheck.Address_Addr3))
                            insertcommand = insertcommand & ",Address_Addr3=:Address_Addr3"
                        End If
                        If iCheck.Address_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr4", iCheck.Address_Addr4))
                            insertcommand = insertcommand & ",Address_Addr4=:Address_Addr4"
                        End If
                        If iCheck.Address_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr5", iCheck.Address_Addr5))
                            insertcommand = insertcommand & ",Address_Addr5=:Address_Addr5"
                        End If
                        If iCheck.Address_City <> "" Then
                            .Parameters.Add(New OracleParameter("Address_City", iCheck.Address_City))
                            insertcommand = insertcommand & ",Address_City=:Address_City"
                        End If
                        If iCheck.Address_State <> "" Then
                            .Parameters.Add(New OracleParameter("Address_State", iCheck.Address_State))
                            insertcommand = insertcommand & ",Address_State=:Address_State"
                        End If
                        If iCheck.Address_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("Address_PostalCode", iCheck.Address_PostalCode))
                            insertcommand = insertcommand & ",Address_PostalCode=:Address_PostalCode"
                        End If
                        If iCheck.Address_Country <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Country", iCheck.Address_Country))
                            insertcommand = insertcommand & ",Address_Country=:Address_Country"
                        End If
                        If iCheck.Address_Note <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Note", iCheck.Address_Note))
                            insertcommand = insertcommand & ",Address_Note=:Address_Note"
                        End If
                        If iCheck.IsToBePrinted <> "" Then
                            ' IsToBePrinted and IsTaxIncluded are bound as the text they arrive
                            ' as. No conversion to a boolean or a number happens in this method.
                            .Parameters.Add(New OracleParameter("IsToBePrinted", iCheck.IsToBePrinted))
                            insertcommand = insertcommand & ",IsToBePrinted=:IsToBePrinted"
                        End If
                        If iCheck.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", iCheck.IsTaxIncluded))
                            insertcommand = insertcommand & ",IsTaxIncluded=:IsTaxIncluded"
                        End If
                        If iCheck.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", iCheck.SalesTaxCodeRef_ListID))
                            insertcommand = insertcommand & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If
                        If iCheck.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", iCheck.SalesTaxCodeRef_FullName))
                            insertcommand = insertcommand & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If
                        If iCheck.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as a plain string. No GUID parsing or format
                            ' check happens here.
                            .Parameters.Add(New OracleParameter("ExternalGUID", iCheck.ExternalGUID))
                            insertcommand = insertcommand & ",ExternalGUID=:ExternalGUID"
                        End If

                        ' LSData is written on every update, whatever the check holds. The insert
                        ' branch never names this column.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        ' Because this clause is always added, the SET list is never empty. A
                        ' check whose optional fields are all blank still produces "UPDATE checks
                        ' Set LSData=:LSData WHERE TxnID=:TxnID" once the Replace drops the
                        ' leading comma.
                        insertcommand = insertcommand & ",LSData=:LSData"


                        ' UserData is written only when the source has a value, so a blank value
                        ' on this run keeps whatever is stored. This does not depend on
                        ' gSupportUserDataField.
                        If iCheck.UserData <> "" Then
                            ' UserData comes after LSData in the SET text, so its parameter must
                            ' be added after the LSData parameter, as it is here, for positional
                            ' binding to pair them correctly.
                            .Parameters.Add(New OracleParameter("UserData", iCheck.UserData))
                            insertcommand = insertcommand & ",UserData=:UserData"
                        End If


                        ' The key parameter is added after every SET parameter because the WHERE
                        ' placeholder comes last in the text. With positional binding, moving this
                        ' block above the SET clauses would bind the TxnID value to the first SET
                        ' column and shift every other value one slot along.
                        .Parameters.Add(New OracleParameter("TxnID", If(iCheck.TxnID, "")))
                        ' The If operator on the line above turns a Nothing TxnID into an empty
                        ' string, so the key parameter always has a value. TxnID appears only in
                        ' the WHERE clause, so the update never changes a row's key.
                        insertcommand = insertcommand & " WHERE TxnID=:TxnID"
                        ' Replace changes the text only when TimeCreated was skipped, because only
                        ' then does "Set ," appear. When TimeCreated is present the string has no
                        ' such sequence and is left as it is.
                        insertcommand = insertcommand.Replace("UPDATE checks Set ,", "UPDATE checks Set ")


                        ' The connection is attached after the text is built. The command only
                        ' needs Connection and CommandText in place before ExecuteNonQuery runs.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' Worked example: a check with only TimeCreated, Amount and TxnID filled
                        ' gives "UPDATE checks Set
                        ' TimeCreated=:TimeCreated,Amount=:Amount,LSData=:LSData WHERE
                        ' TxnID=:TxnID". The four parameters are added in that same order, as
                        ' positional binding needs.
                        .CommandText = insertcommand
                    End With
                    ' The update runs on its own, outside any transaction. Once it returns, its
                    ' change stays even if a later child pass fails for the same check.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' Counted whenever ExecuteNonQuery returns without an exception. Its return
                    ' value, the number of affected rows, is not read, so an update that matched
                    ' no row still counts.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' ColCmd and ValCmd live outside the loop. Without this reset, the columns of
                    ' the previous check would lead this check's column list and the statement
                    ' would repeat columns.
                    ColCmd = ""
                    ValCmd = ""
                    ' This branch is reached when CtrTest is 0. CtrTest is 0 when the lookup found
                    ' nothing, and also when it never ran in this run.
                    insertcommand = "INSERT INTO checks ( "
                    ' A new command is also created for the insert, replacing the one that ran the
                    ' count query.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' TxnID is the one column that goes in without a leading comma. The column
                        ' list and the VALUES list are well formed only when it is filled, and
                        ' every later column relies on the leading comma.
                        If iCheck.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", iCheck.TxnID))
                            ' Unlike the update, where TxnID is bound last for the WHERE clause,
                            ' here it is the first column, the first placeholder and the first
                            ' parameter.
                            ColCmd = ColCmd & "TxnID"
                            ValCmd = ValCmd & ":TxnID"
                        End If
                        If iCheck.TimeCreated <> "" Then
                            ' Dates in the insert use the same culture-dependent parse as in the
                            ' update, so a given string behaves the same on both paths.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(iCheck.TimeCreated)))
                            ColCmd = ColCmd & ",TimeCreated"
                            ValCmd = ValCmd & ",:TimeCreated"
                        End If
                        If iCheck.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(iCheck.TimeModified)))
                            ColCmd = ColCmd & ",TimeModified"
                            ValCmd = ValCmd & ",:TimeModified"
                        End If
                        If iCheck.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", iCheck.EditSequence))
                            ColCmd = ColCmd & ",EditSequence"
                            ValCmd = ValCmd & ",:EditSequence"
                        End If
                        If iCheck.TxnNumber <> "" Then
                            ' TxnNumber, like EditSequence, goes into the insert as text.
                            .Parameters.Add(New OracleParameter("TxnNumber", iCheck.TxnNumber))
                            ColCmd = ColCmd & ",TxnNumber"
                            ValCmd = ValCmd & ",:TxnNumber"
                        End If
                        If iCheck.AccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", iCheck.AccountRef_ListID))
                            ColCmd = ColCmd & ",AccountRef_ListID"
                            ValCmd = ValCmd & ",:AccountRef_ListID"
                        End If
                        If iCheck.AccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", iCheck.AccountRef_FullName))
                            ColCmd = ColCmd & ",AccountRef_FullName"
                            ValCmd = ValCmd & ",:AccountRef_FullName"
                        End If
                        If iCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", iCheck.PayeeEntityRef_ListID))
                            ColCmd = ColCmd & ",PayeeEntityRef_ListID"
                            ValCmd = ValCmd & ",:PayeeEntityRef_ListID"
                        End If
                        If iCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", iCheck.PayeeEntityRef_FullName))
                            ColCmd = ColCmd & ",PayeeEntityRef_FullName"
                            ValCmd = ValCmd & ",:PayeeEntityRef_FullName"
                        End If
                        If iCheck.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", iCheck.RefNumber))
                            ColCmd = ColCmd & ",RefNumber"
                            ValCmd = ValCmd & ",:RefNumber"
                        End If
                        If iCheck.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(iCheck.TxnDate)))
                            ColCmd = ColCmd & ",TxnDate"
                            ValCmd = ValCmd & ",:TxnDate"
                        End If
                        If iCheck.Amount <> "" Then
                            ' A parse failure for any decimal here throws before ExecuteNonQuery
                            ' runs. No partial row is written for the check, and the error goes to
                            ' the Catch for this check.
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(iCheck.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                            ColCmd = ColCmd & ",Amount"
                            ValCmd = ValCmd & ",:Amount"
                        End If
                        If iCheck.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", iCheck.CurrencyRef_ListID))
                            ColCmd = ColCmd & ",CurrencyRef_ListID"
                            ValCmd = ValCmd & ",:CurrencyRef_ListID"
                        End If
                        If iCheck.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", iCheck.CurrencyRef_FullName))
                            ColCmd = ColCmd & ",CurrencyRef_FullName"
                            ValCmd = ValCmd & ",:CurrencyRef_FullName"
                        End If
                        If iCheck.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(iCheck.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture)))
                            ColCmd = ColCmd & ",ExchangeRate"
                            ValCmd = ValCmd & ",:ExchangeRate"
                        End If
                        If iCheck.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(iCheck.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture)))
                            ColCmd = ColCmd & ",AmountInHomeCurrency"
                            ValCmd = ValCmd & ",:AmountInHomeCurrency"
                        End If
                        If iCheck.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", iCheck.Memo))
                            ColCmd = ColCmd & ",Memo"
                            ValCmd = ValCmd & ",:Memo"
                        End If
                        If iCheck.Address_Addr1 <> "" Then
                            ' The insert lists its optional fields in the same order as the SET
                            ' list of the update. The leading column differs: TxnID here and
                            ' TimeCreated there.
                            .Parameters.Add(New OracleParameter("Address_Addr1", iCheck.Address_Addr1))
                            ColCmd = ColCmd & ",Address_Addr1"
                            ValCmd = ValCmd & ",:Address_Addr1"
                        End If
                        If iCheck.Address_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr2", iCheck.Address_Addr2))
                            ColCmd = ColCmd & ",Address_Addr2"
                            ValCmd = ValCmd & ",:Address_Addr2"
                        End If
                        If iCheck.Address_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr3", iCheck.Address_Addr3))
                            ColCmd = ColCmd & ",Address_Addr3"
                            ValCmd = ValCmd & ",:Address_Addr3"
                        End If
                        If iCheck.Address_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr4", iCheck.Address_Addr4))
                            ColCmd = ColCmd & ",Address_Addr4"
                            ValCmd = ValCmd & ",:Address_Addr4"
                        End If
                        If iCheck.Address_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr5", iCheck.Address_Addr5))
                            ColCmd = ColCmd & ",Address_Addr5"
                            ValCmd = ValCmd & ",:Address_Addr5"
                        End If
                        If iCheck.Address_City <> "" Then
                            .Parameters.Add(New OracleParameter("Address_City", iCheck.Address_City))
                            ColCmd = ColCmd & ",Address_City"
                            ValCmd = ValCmd & ",:Address_City"
                        End If
                        If iCheck.Address_State <> "" Then
                            .Parameters.Add(New OracleParameter("Address_State", iCheck.Address_State))
                            ColCmd = ColCmd & ",Address_State"
                            ValCmd = ValCmd & ",:Address_State"
                        End If
                        If iCheck.Address_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("Address_PostalCode", iCheck.Address_PostalCode))
                            ColCmd = ColCmd & ",Address_PostalCode"
                            ValCmd = ValCmd & ",:Address_PostalCode"
                        End If
                        If iCheck.Address_Country <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Country", iCheck.Address_Country))
                            ColCmd = ColCmd & ",Address_Country"
                            ValCmd = ValCmd & ",:Address_Country"
                        End If
                        If iCheck.Address_Note <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Note", iCheck.Address_Note))
                            ColCmd = ColCmd & ",Address_Note"
                            ValCmd = ValCmd & ",:Address_Note"
                        End If
                        If iCheck.IsToBePrinted <> "" Then
                            ' The flag fields go in as the text received, matching the update
                            ' branch, so the stored form depends entirely on the source values.
                            .Parameters.Add(New OracleParameter("IsToBePrinted", iCheck.IsToBePrinted))
                            ColCmd = ColCmd & ",IsToBePrinted"
                            ValCmd = ValCmd & ",:IsToBePrinted"
                        End If
                        If iCheck.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", iCheck.IsTaxIncluded))
                            ColCmd = ColCmd & ",IsTaxIncluded"
                            ValCmd = ValCmd & ",:IsTaxIncluded"
                        End If
                        If iCheck.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", iCheck.SalesTaxCodeRef_ListID))
                            ColCmd = ColCmd & ",SalesTaxCodeRef_ListID"
                            ValCmd = ValCmd & ",:SalesTaxCodeRef_ListID"
                        End If
                        If iCheck.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", iCheck.SalesTaxCodeRef_FullName))
                            ColCmd = ColCmd & ",SalesTaxCodeRef_FullName"
                            ValCmd = ValCmd & ",:SalesTaxCodeRef_FullName"
                        End If
                        If iCheck.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", iCheck.ExternalGUID))
                            ColCmd = ColCmd & ",ExternalGUID"
                            ValCmd = ValCmd & ",:ExternalGUID"
                        End If
                        ' UserData is the last optional column of the insert. LSData is not part
                        ' of the insert.
                        If iCheck.UserData <> "" Then
                            ' UserData is inserted whenever it is filled, whatever
                            ' gSupportUserDataField says, the same as in the update branch.
                            .Parameters.Add(New OracleParameter("UserData", iCheck.UserData))
                            ColCmd = ColCmd & ",UserData"
                            ValCmd = ValCmd & ",:UserData"
                        End If

                        ' Worked example: a check with only TxnID and Amount filled gives "INSERT
                        ' INTO checks ( TxnID,Amount ) VALUES ( :TxnID,:Amount )". Because both
                        ' strings grow inside the same If blocks as the parameters, columns,
                        ' placeholders and parameters stay in one order.
                        insertcommand = insertcommand & ColCmd & " ) VALUES ( " & ValCmd & " )"

                        ' The insert is bound to the same shared connection as the count query and
                        ' every other statement in the method.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = insertcommand
                    End With

                    ' A database error here, such as a constraint violation, is caught below, and
                    ' gRowsAdded is left unchanged for this check.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' Counted only after the insert returns. A check that throws in the parameter
                    ' building or in the insert is not counted.
                    gRowsAdded = gRowsAdded + 1

                End If

            Catch ex As Exception
                ' A failure on one check is logged and recorded through NewError, and the loop
                ' moves on to the next check. The counters for rows added or updated are not
                ' touched for a failed check. The logged SQL is the last statement built. When the
                ' failure happens before a new statement is started, for example in the count
                ' query, that text belongs to an earlier check.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The log line joins the TxnID, the SQL text and the exception message. Parameter
                ' values are not included, so the log shows placeholders such as :Amount rather
                ' than the data that was sent.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & iCheck.TxnID & ". " & insertcommand & " " & ex.Message, gMyName, False)
                ' NewError receives TableNameQB as its table label. The child passes pass literal
                ' names such as "LinkedTxn" instead.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, iCheck.TxnID, Nothing)

            End Try

        Next


        ' The child passes run over the whole list again, so all linked transactions are written
        ' before any expense line, and so on. They also run for checks whose own row failed above,
        ' because nothing records that failure here.
        If gSupportSubTablesPopulate Then

            ' This is the first of four passes, each a full walk of _checkList. Each check is
            ' visited once per pass, so its linked transactions are written only after every
            ' check's own row has been handled.
            For Each iCheck As Check In _checkList
                ' A check whose list is empty gets only the delete call in the Else branch, with no
                ' inserts. Any linkedtxnret rows it already has are removed.
                If iCheck.linkedTxnList.Count > 0 Then
                    ' The cancel flag is read only for checks that have linked transactions.
                    ' Checks with empty lists keep getting their delete call through the Else
                    ' branch after a cancel is requested, until the next check with entries is
                    ' reached.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' This call is outside the Try, so an exception from it leaves OraclePopulate
                    ' at once and skips every remaining check and pass. It runs before this
                    ' check's inserts. The key is the check's TxnID, while the rows written below
                    ' carry their own PARENT_IDKEY.
                    DeleteChildRecordFromDB("linkedtxnret", iCheck.TxnID)

                    ' StatusEvent is raised once for each check that has entries, not once per
                    ' pass.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    Dim i As Long = 0
                    ' For a check with three linked transactions, progress reads 1 of 3, 2 of 3
                    ' and 3 of 3, then restarts at 1 for the next check with entries.
                    Dim count As Long = iCheck.linkedTxnList.Count

                    For Each iCheckLinkedTxn As LinkedTxn In iCheck.linkedTxnList
                        Try
                            ' i is advanced before the insert, so a row that fails still moves the
                            ' progress on.
                            i = i + 1
                            ' i and count restart for each check. During the child passes, the
                            ' progress counters show the position within one check's list, not
                            ' within the whole run.
                            RaiseEvent RecordEvent(i, count)

                            ' The same reset applies to every child row. The strings are shared
                            ' with the check loop and with every other pass.
                            ColCmd = ""
                            ValCmd = ""
                            insertcommand = "INSERT INTO linkedtxnret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' This is the linked transaction's own TxnID, not the check's. It
                                ' is the one column with no leading comma, so the statement is
                                ' well formed only when it is filled.
                                If iCheckLinkedTxn.TxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnID", iCheckLinkedTxn.TxnID))
                                    ColCmd = ColCmd & "TxnID"
                                    ValCmd = ValCmd & ":TxnID"
                                End If
                                If iCheckLinkedTxn.TxnType <> "" Then
                                    ' TxnType, RefNumber and LinkType are bound as text. Only
                                    ' TxnDate and Amount are converted in this block.
                                    .Parameters.Add(New OracleParameter("TxnType", iCheckLinkedTxn.TxnType))
                                    ColCmd = ColCmd & ",TxnType"
                                    ValCmd = ValCmd & ",:TxnType"
                                End If
                                If iCheckLinkedTxn.TxnDate <> "" Then
                                    ' Linked transaction dates go through the same
                                    ' culture-dependent parse as the check dates, and a parse
                                    ' failure skips only this linked row.
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(iCheckLinkedTxn.TxnDate)))
                                    ColCmd = ColCmd & ",TxnDate"
                                    ValCmd = ValCmd & ",:TxnDate"
                                End If
                                If iCheckLinkedTxn.RefNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber", iCheckLinkedTxn.RefNumber))
                                    ColCmd = ColCmd & ",RefNumber"
                                    ValCmd = ValCmd & ",:RefNumber"
                                End If

                                If iCheckLinkedTxn.LinkType <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkType", iCheckLinkedTxn.LinkType))
                                    ColCmd = ColCmd & ",LinkType"
                                    ValCmd = ValCmd & ",:LinkType"
                                End If
                                If iCheckLinkedTxn.Amount <> "" Then
                                    ' The Amount of a linked transaction uses the
                                    ' invariant-culture decimal parse, so a dot is the decimal
                                    ' mark here as well.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(iCheckLinkedTxn.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                                    ColCmd = ColCmd & ",Amount"
                                    ValCmd = ValCmd & ",:Amount"
                                End If
                                ' The parent link comes from the child object's own PARENT_IDKEY,
                                ' not from iCheck.TxnID. A child with that field empty is inserted
                                ' with no link.
                                If iCheckLinkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", iCheckLinkedTxn.PARENT_IDKEY))
                                    ColCmd = ColCmd & ",PARENT_IDKEY"
                                    ValCmd = ValCmd & ",:PARENT_IDKEY"
                                End If
                                ' SeqNum is bound as text with no conversion. Any numeric
                                ' conversion is left to the database column.
                                If CStr(iCheckLinkedTxn.SeqNum) <> "" Then
                                    ' The test applies CStr to SeqNum before comparing, so it
                                    ' works whatever SeqNum's type is. The parameter itself
                                    ' receives the value as it is.
                                    .Parameters.Add(New OracleParameter("SeqNum", iCheckLinkedTxn.SeqNum))
                                    ColCmd = ColCmd & ",SeqNum"
                                    ValCmd = ValCmd & ",:SeqNum"
                                End If

                                ' Example: a linked transaction with TxnID, TxnType and SeqNum
                                ' filled gives "INSERT INTO linkedtxnret ( TxnID,TxnType,SeqNum )
                                ' VALUES ( :TxnID,:TxnType,:SeqNum )".
                                insertcommand = insertcommand & ColCmd & " ) VALUES ( " & ValCmd & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = insertcommand
                            End With

                            ' Child tables have no update path. After the delete above, every row
                            ' for this check is inserted as new, so rerunning the same check
                            ' replaces its linked rows instead of merging with them.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Catch ex As Exception
                            ' The log and NewError carry the linked transaction's TxnID, so to
                            ' trace a failure back to its check you need PARENT_IDKEY.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            ' insertcommand is reset at the top of this Try, so the logged text
                            ' belongs to this linked row. If a parse fails before the column list
                            ' is appended, only "INSERT INTO linkedtxnret ( " is logged.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & iCheckLinkedTxn.TxnID & ". " & insertcommand & " " & ex.Message, gMyName, False)
                            NewError("LinkedTxn", "Populating Oracle  db", ex.Message, iCheckLinkedTxn.TxnID, Nothing)

                        End Try

                    Next
                Else
                    ' A check with no linked transactions still gets the delete, so rows left from
                    ' an earlier run are removed instead of kept.
                    DeleteChildRecordFromDB("linkedtxnret", iCheck.TxnID)
                End If

            Next

            ' The expense pass starts only after every check's linked transactions are done. A
            ' check's expense rows are therefore written in a separate walk over the list.
            For Each iCheck As Check In _checkList
                ' Cancellation is checked once per check that has expense lines, never between
                ' rows. A check with a long list runs to the end before a cancel takes effect.
                If iCheck.expenseLineRetList.Count > 0 Then
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        ' Leaving here skips the remaining expense lines and the whole item line
                        ' and item group passes for every check.
                        Exit Sub
                    End If

                    ' Called once per check, before its expense lines are inserted, and outside
                    ' the Try like the linked-transaction delete, so an exception here ends the
                    ' method.
                    DeleteChildRecordFromDB("expenselineret", iCheck.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    Dim i As Long = 0
                    Dim count As Long = iCheck.expenseLineRetList.Count

                    ' Each expense line has its own Try, so one bad line does not stop the rest of
                    ' the same check's lines.
                    For Each iexpenseLineRet As ExpenseLineRet In iCheck.expenseLineRetList
                        Try
                            i = i + 1
                            ' Progress counts expense lines within the current check, as in the
                            ' linked pass.
                            RaiseEvent RecordEvent(i, count)

                            ColCmd = ""
                            ValCmd = ""
                            insertcommand = "INSERT INTO expenselineret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' TxnLineID leads the column list without a comma. Every later
                                ' column is prefixed with one, so this field must be filled for
                                ' the statement to parse.
                                If iexpenseLineRet.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", iexpenseLineRet.TxnLineID))
                                    ColCmd = ColCmd & "TxnLineID"
                                    ValCmd = ValCmd & ":TxnLineID"
                                End If
                                If iexpenseLineRet.AccountRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_ListID", iexpenseLineRet.AccountRef_ListID))
                                    ColCmd = ColCmd & ",AccountRef_ListID"
                                    ValCmd = ValCmd & ",:AccountRef_ListID"
                                End If
                                If iexpenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_FullName", iexpenseLineRet.AccountRef_FullName))
                                    ColCmd = ColCmd & ",AccountRef_FullName"
                                    ValCmd = ValCmd & ",:AccountRef_FullName"
                                End If
                                If iexpenseLineRet.Amount <> "" Then
                                    ' Expense amounts use the invariant-culture decimal parse. A
                                    ' failure skips only this expense line, because the Try wraps
                                    ' each line.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(iexpenseLineRet.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                                    ColCmd = ColCmd & ",Amount"
                                    ValCmd = ValCmd & ",:Amount"
                                End If
                                If iexpenseLineRet.Memo <> "" Then
                                    .Parameters.Add(New OracleParameter("Memo", iexpenseLineRet.Memo))
                                    ColCmd = ColCmd & ",Memo"
                                    ValCmd = ValCmd & ",:Memo"
                                End If
                                If iexpenseLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", iexpenseLineRet.CustomerRef_ListID))
                                    ColCmd = ColCmd & ",CustomerRef_ListID"
                                    ValCmd = ValCmd & ",:CustomerRef_ListID"
                                End If
                                If iexpenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", iexpenseLineRet.CustomerRef_FullName))
                                    ColCmd = ColCmd & ",CustomerRef_FullName"
                                    ValCmd = ValCmd & ",:CustomerRef_FullName"
                                End If
                                If iexpenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", iexpenseLineRet.ClassRef_ListID))
                                    ColCmd = ColCmd & ",ClassRef_ListID"
                                    ValCmd = ValCmd & ",:ClassRef_ListID"
                                End If
                                If iexpenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", iexpenseLineRet.ClassRef_FullName))
                                    ColCmd = ColCmd & ",ClassRef_FullName"
                                    ValCmd = ValCmd & ",:ClassRef_FullName"
                                End If
                                If iexpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", iexpenseLineRet.SalesTaxCodeRef_ListID))
                                    ColCmd = ColCmd & ",SalesTaxCodeRef_ListID"
                                    ValCmd = ValCmd & ",:SalesTaxCodeRef_ListID"
                                End If
                                If iexpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", iexpenseLineRet.SalesTaxCodeRef_FullName))
                                    ColCmd = ColCmd & ",SalesTaxCodeRef_FullName"
                                    ValCmd = ValCmd & ",:SalesTaxCodeRef_FullName"
                                End If
                                If iexpenseLineRet.BillableStatus <> "" Then
                                    ' BillableStatus is stored as the text received.
                                    .Parameters.Add(New OracleParameter("BillableStatus", iexpenseLineRet.BillableStatus))
                                    ColCmd = ColCmd & ",BillableStatus"
                                    ValCmd = ValCmd & ",:BillableStatus"
                                End If
                                If iexpenseLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", iexpenseLineRet.SalesRepRef_ListID))
                                    ColCmd = ColCmd & ",SalesRepRef_ListID"
                                    ValCmd = ValCmd & ",:SalesRepRef_ListID"
                                End If
                                If iexpenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", iexpenseLineRet.SalesRepRef_FullName))
                                    ColCmd = ColCmd & ",SalesRepRef_FullName"
                                    ValCmd = ValCmd & ",:SalesRepRef_FullName"
                                End If
                                ' Custom fields 1 to 15 are each optional. A blank one leaves the
                                ' column out of the insert, so the column takes its table default.
                                If iexpenseLineRet.CustomField1 <> "" Then
                                    ' Example: a line with only CustomField2 and CustomField7
                                    ' filled adds just those two columns, in that order, after
                                    ' whatever earlier columns are filled.
                                    .Parameters.Add(New OracleParameter("CustomField1", iexpenseLineRet.CustomField1))
                                    ColCmd = ColCmd & ",CustomField1"
                                    ValCmd = ValCmd & ",:CustomField1"
                                End If
                                If iexpenseLineRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", iexpenseLineRet.CustomField2))
                                    ColCmd = ColCmd & ",CustomField2"
                                    ValCmd = ValCmd & ",:CustomField2"
                                End If
                                If iexpenseLineRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", iexpenseLineRet.CustomField3))
                                    ColCmd = ColCmd & ",CustomField3"
                                    ValCmd = ValCmd & ",:CustomField3"
                                End If
                                If iexpenseLineRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", iexpenseLineRet.CustomField4))
                                    ColCmd = ColCmd & ",CustomField4"
                                    ValCmd = ValCmd & ",:CustomField4"
                                End If
                                If iexpenseLineRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", iexpenseLineRet.CustomField5))
                                    ColCmd = ColCmd & ",CustomField5"
                                    ValCmd = ValCmd & ",:CustomField5"
                                End If
                                If iexpenseLineRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", iexpenseLineRet.CustomField6))
                                    ColCmd = ColCmd & ",CustomField6"
                                    ValCmd = ValCmd & ",:CustomField6"
                                End If
                                If iexpenseLineRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", iexpenseLineRet.CustomField7))
                                    ColCmd = ColCmd & ",CustomField7"
                                    ValCmd = ValCmd & ",:CustomField7"
                                End If
                                If iexpenseLineRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", iexpenseLineRet.CustomField8))
                                    ColCmd = ColCmd & ",CustomField8"
                                    ValCmd = ValCmd & ",:CustomField8"
                                End If
                                If iexpenseLineRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", iexpenseLineRet.CustomField9))
                                    ColCmd = ColCmd & ",CustomField9"
                                    ValCmd = ValCmd & ",:CustomField9"
                                End If
                                If iexpenseLineRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", iexpenseLineRet.CustomField10))
                                    ColCmd = ColCmd & ",CustomField10"
                                    ValCmd = ValCmd & ",:CustomField10"
                                End If
                                If iexpenseLineRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", iexpenseLineRet.CustomField11))
                                    ColCmd = ColCmd & ",CustomField11"
                                    ValCmd = ValCmd & ",:CustomField11"
                                End If
                                If iexpenseLineRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", iexpenseLineRet.CustomField12))
                                    ColCmd = ColCmd & ",CustomField12"
                                    ValCmd = ValCmd & ",:CustomField12"
                                End If
                                If iexpenseLineRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", iexpenseLineRet.CustomField13))
                                    ColCmd = ColCmd & ",CustomField13"
                                    ValCmd = ValCmd & ",:CustomField13"
                                End If
                                If iexpenseLineRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", iexpenseLineRet.CustomField14))
                                    ColCmd = ColCmd & ",CustomField14"
                                    ValCmd = ValCmd & ",:CustomField14"
                                End If
                                If iexpenseLineRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", iexpenseLineRet.CustomField15))
                                    ColCmd = ColCmd & ",CustomField15"
                                    ValCmd = ValCmd & ",:CustomField15"
                                End If
                                If iexpenseLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the expense line itself. The stored
                                    ' link to the check depends on that field, not on the TxnID
                                    ' used for the delete above.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", iexpenseLineRet.PARENT_IDKEY))
                                    ColCmd = ColCmd & ",PARENT_IDKEY"
                                    ValCmd = ValCmd & ",:PARENT_IDKEY"
                                End If
                                If CStr(iexpenseLineRet.SeqNum) <> "" Then
                                    ' This is the same CStr test on SeqNum as in the linked pass,
                                    ' and the value is bound unconverted.
                                    .Parameters.Add(New OracleParameter("SeqNum", iexpenseLineRet.SeqNum))
                                    ColCmd = ColCmd & ",SeqNum"
                                    ValCmd = ValCmd & ",:SeqNum"
                                End If


                                ' The VALUES list lines up with the column list because both grew
                                ' inside the same If blocks above.
                                insertcommand = insertcommand & ColCmd & " ) VALUES ( " & ValCmd & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = insertcommand
                            End With

                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Catch ex As Exception
                            ' Errors are keyed by the expense line's TxnLineID. The loop continues
                            ' with the next line of the same check.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            ' If a parse fails before the column list is appended, the logged text
                            ' is only "INSERT INTO expenselineret ( " with no columns.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & iexpenseLineRet.TxnLineID & ". " & insertcommand & " " & ex.Message, gMyName, False)
                            NewError("ExpenseLineRet", "Populating Oracle  db", ex.Message, iexpenseLineRet.TxnLineID, Nothing)

                        End Try


                    Next
                Else
                    ' Checks without expense lines still have their expense rows removed, so those
                    ' rows do not outlive the source data.
                    DeleteChildRecordFromDB("expenselineret", iCheck.TxnID)
                End If
            Next

            ' The item line pass is the third of four. It starts only after every check's expense
            ' lines are done.
            For Each iCheck As Check In _checkList
                If iCheck.itemLineRetList.Count > 0 Then
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Same pattern for item lines: called once per check with the check's TxnID,
                    ' before the inserts, and outside any Try.
                    DeleteChildRecordFromDB("itemlineret", iCheck.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim i As Long = 0
                    ' count is this check's own item line total. Lines nested in item groups are
                    ' not included, because they are written in the last pass without progress
                    ' events.
                    Dim count As Long = iCheck.itemLineRetList.Count

                    ' Item lines follow the same pattern as expense lines: one insert per line,
                    ' each in its own Try, with progress counted within the check.
                    For Each itemLineRet As ItemLineRet In iCheck.itemLineRetList
                        Try


                            i = i + 1
                            RaiseEvent RecordEvent(i, count)

                            ColCmd = ""
                            ValCmd = ""
                            insertcommand = "INSERT INTO itemlineret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' The item-line column list starts with TxnLineID with no comma,
                                ' and the nested item lines below follow the same pattern.
                                If itemLineRet.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", itemLineRet.TxnLineID))
                                    ColCmd = ColCmd & "TxnLineID"
                                    ValCmd = ValCmd & ":TxnLineID"
                                End If
                                If itemLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", itemLineRet.ItemRef_ListID))
                                    ColCmd = ColCmd & ",ItemRef_ListID"
                                    ValCmd = ValCmd & ",:ItemRef_ListID"
                                End If
                                If itemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", itemLineRet.ItemRef_FullName))
                                    ColCmd = ColCmd & ",ItemRef_FullName"
                                    ValCmd = ValCmd & ",:ItemRef_FullName"
                                End If
                                If itemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", itemLineRet.SalesRepRef_ListID))
                                    ColCmd = ColCmd & ",SalesRepRef_ListID"
                                    ValCmd = ValCmd & ",:SalesRepRef_ListID"
                                End If
                                If itemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", itemLineRet.SalesRepRef_FullName))
                                    ColCmd = ColCmd & ",SalesRepRef_FullName"
                                    ValCmd = ValCmd & ",:SalesRepRef_FullName"
                                End If
                                If itemLineRet.InvSiteRef_ListID <> "" Then
                                    ' The inventory site and site location references are separate
                                    ' pairs, each written only when filled.
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", itemLineRet.InvSiteRef_ListID))
                                    ColCmd = ColCmd & ",InvSiteRef_ListID"
                                    ValCmd = ValCmd & ",:InvSiteRef_ListID"
                                End If
                                If itemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", itemLineRet.InvSiteRef_FullName))
                                    ColCmd = ColCmd & ",InvSiteRef_FullName"
                                    ValCmd = ValCmd & ",:InvSiteRef_FullName"
                                End If
                                If itemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", itemLineRet.InvSiteLocRef_ListID))
                                    ColCmd = ColCmd & ",InvSiteLocRef_ListID"
                                    ValCmd = ValCmd & ",:InvSiteLocRef_ListID"
                                End If
                                If itemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", itemLineRet.InvSiteLocRef_FullName))
                                    ColCmd = ColCmd & ",InvSiteLocRef_FullName"
                                    ValCmd = ValCmd & ",:InvSiteLocRef_FullName"
                                End If
                                If itemLineRet.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are bound as text with no format
                                    ' check.
                                    .Parameters.Add(New OracleParameter("SerialNumber", itemLineRet.SerialNumber))
                                    ColCmd = ColCmd & ",SerialNumber"
                                    ValCmd = ValCmd & ",:SerialNumber"
                                End If
                                If itemLineRet.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", itemLineRet.LotNumber))
                                    ColCmd = ColCmd & ",LotNumber"
                                    ValCmd = ValCmd & ",:LotNumber"
                                End If
                                ' The property Desc is written to the column and parameter named
                                ' Description. Keep all three in step if any of them is renamed.
                                If itemLineRet.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", itemLineRet.Desc))
                                    ColCmd = ColCmd & ",Description"
                                    ValCmd = ValCmd & ",:Description"
                                End If

                                If itemLineRet.Quantity <> "" Then
                                    ' Quantity and Cost are parsed with the invariant culture, like
                                    ' Amount, and a bad value skips only this line.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemLineRet.Quantity, System.Globalization.CultureInfo.InvariantCulture)))
                                    ColCmd = ColCmd & ",Quantity"
                                    ValCmd = ValCmd & ",:Quantity"
                                End If

                                If itemLineRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure and its override set reference are written as
                                    ' text. Quantity is stored as given, with no unit conversion
                                    ' applied.
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", itemLineRet.UnitOfMeasure))
                                    ColCmd = ColCmd & ",UnitOfMeasure"
                                    ValCmd = ValCmd & ",:UnitOfMeasure"
                                End If
                                If itemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", itemLineRet.OverrideUOMSetRef_ListID))
                                    ColCmd = ColCmd & ",OverrideUOMSetRef_ListID"
                                    ValCmd = ValCmd & ",:OverrideUOMSetRef_ListID"
                                End If
                                If itemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", itemLineRet.OverrideUOMSetRef_FullName))
                                    ColCmd = ColCmd & ",OverrideUOMSetRef_FullName"
                                    ValCmd = ValCmd & ",:OverrideUOMSetRef_FullName"
                                End If
                                If itemLineRet.Cost <> "" Then
                                    .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(itemLineRet.Cost, System.Globalization.CultureInfo.InvariantCulture)))
                                    ColCmd = ColCmd & ",Cost"
                                    ValCmd = ValCmd & ",:Cost"
                                End If
                                If itemLineRet.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(itemLineRet.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                                    ColCmd = ColCmd & ",Amount"
                                    ValCmd = ValCmd & ",:Amount"
                                End If
                                If itemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", itemLineRet.CustomerRef_ListID))
                                    ColCmd = ColCmd & ",CustomerRef_ListID"
                                    ValCmd = ValCmd & ",:CustomerRef_ListID"
                                End If
                                If itemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", itemLineRet.CustomerRef_FullName))
                                    ColCmd = ColCmd & ",CustomerRef_FullName"
                                    ValCmd = ValCmd & ",:CustomerRef_FullName"
                                End If
                                If itemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", itemLineRet.ClassRef_ListID))
                                    ColCmd = ColCmd & ",ClassRef_ListID"
                                    ValCmd = ValCmd & ",:ClassRef_ListID"
                                End If
                                If itemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", itemLineRet.ClassRef_FullName))
                                    ColCmd = ColCmd & ",ClassRef_FullName"
                                    ValCmd = ValCmd & ",:ClassRef_FullName"
                                End If
                                If itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", itemLineRet.SalesTaxCodeRef_ListID))
                                    ColCmd = ColCmd & ",SalesTaxCodeRef_ListID"
                                    ValCmd = ValCmd & ",:SalesTaxCodeRef_ListID"
                                End If
                                If itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", itemLineRet.SalesTaxCodeRef_FullName))
                                    ColCmd = ColCmd & ",SalesTaxCodeRef_FullName"
                                    ValCmd = ValCmd & ",:SalesTaxCodeRef_FullName"
                                End If
                                If itemLineRet.BillableStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus", itemLineRet.BillableStatus))
                                    ColCmd = ColCmd & ",BillableStatus"
                                    ValCmd = ValCmd & ",:BillableStatus"
                                End If
                                If itemLineRet.LinkedTxnID <> "" Then
                                    ' LinkedTxnID and LinkedTxnLineID are stored as given. Nothing
                                    ' here checks that the referenced transaction or line exists.
                                    .Parameters.Add(New OracleParameter("LinkedTxnID", itemLineRet.LinkedTxnID))
                                    ColCmd = ColCmd & ",LinkedTxnID"
                                    ValCmd = ValCmd & ",:LinkedTxnID"
                                End If
                                If itemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnLineID", itemLineRet.LinkedTxnLineID))
                                    ColCmd = ColCmd & ",LinkedTxnLineID"
                                    ValCmd = ValCmd & ",:LinkedTxnLineID"
                                End If
                                If itemLineRet.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", itemLineRet.CustomField1))
                                    ColCmd = ColCmd & ",CustomField1"
                                    ValCmd = ValCmd & ",:CustomField1"
                                End If
                                If itemLineRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", itemLineRet.CustomField2))
                                    ColCmd = ColCmd & ",CustomField2"
                                    ValCmd = ValCmd & ",:CustomField2"
                                End If
                                If itemLineRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", itemLineRet.CustomField3))
                                    ColCmd = ColCmd & ",CustomField3"
                                    ValCmd = ValCmd & ",:CustomField3"
                                End If
                                If itemLineRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", itemLineRet.CustomField4))
                                    ColCmd = ColCmd & ",CustomField4"
                                    ValCmd = ValCmd & ",:CustomField4"
                                End If
                                If itemLineRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", itemLineRet.CustomField5))
                                    ColCmd = ColCmd & ",CustomField5"
                                    ValCmd = ValCmd & ",:CustomField5"
                                End If
                                If itemLineRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", itemLineRet.CustomField6))
                                    ColCmd = ColCmd & ",CustomField6"
                                    ValCmd = ValCmd & ",:CustomField6"
                                End If
                                If itemLineRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", itemLineRet.CustomField7))
                                    ColCmd = ColCmd & ",CustomField7"
                                    ValCmd = ValCmd & ",:CustomField7"
                                End If
                                If itemLineRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", itemLineRet.CustomField8))
                                    ColCmd = ColCmd & ",CustomField8"
                                    ValCmd = ValCmd & ",:CustomField8"
                                End If
                                If itemLineRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", itemLineRet.CustomField9))
                                    ColCmd = ColCmd & ",CustomField9"
                                    ValCmd = ValCmd & ",:CustomField9"
                                End If
                                If itemLineRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", itemLineRet.CustomField10))
                                    ColCmd = ColCmd & ",CustomField10"
                                    ValCmd = ValCmd & ",:CustomField10"
                                End If
                                If itemLineRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", itemLineRet.CustomField11))
                                    ColCmd = ColCmd & ",CustomField11"
                                    ValCmd = ValCmd & ",:CustomField11"
                                End If
                                If itemLineRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", itemLineRet.CustomField12))
                                    ColCmd = ColCmd & ",CustomField12"
                                    ValCmd = ValCmd & ",:CustomField12"
                                End If
                                If itemLineRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", itemLineRet.CustomField13))
                                    ColCmd = ColCmd & ",CustomField13"
                                    ValCmd = ValCmd & ",:CustomField13"
                                End If
                                If itemLineRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", itemLineRet.CustomField14))
                                    ColCmd = ColCmd & ",CustomField14"
                                    ValCmd = ValCmd & ",:CustomField14"
                                End If
                                If itemLineRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", itemLineRet.CustomField15))
                                    ColCmd = ColCmd & ",CustomField15"
                                    ValCmd = ValCmd & ",:CustomField15"
                                End If
                                If itemLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemLineRet.PARENT_IDKEY))
                                    ColCmd = ColCmd & ",PARENT_IDKEY"
                                    ValCmd = ValCmd & ",:PARENT_IDKEY"
                                End If
                                ' Top-level item lines can also carry GroupPARENT_IDKEY. It is
                                ' written whenever it is filled, even though these lines are not
                                ' nested in a group.
                                If itemLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", itemLineRet.GroupPARENT_IDKEY))
                                    ColCmd = ColCmd & ",GroupPARENT_IDKEY"
                                    ValCmd = ValCmd & ",:GroupPARENT_IDKEY"
                                End If
                                If CStr(itemLineRet.SeqNum) <> "" Then
                                    .Parameters.Add(New OracleParameter("SeqNum", itemLineRet.SeqNum))
                                    ColCmd = ColCmd & ",SeqNum"
                                    ValCmd = ValCmd & ",:SeqNum"
                                End If


                                ' Example: an item line with TxnLineID, Quantity and Amount filled
                                ' gives "INSERT INTO itemlineret ( TxnLineID,Quantity,Amount )
                                ' VALUES ( :TxnLineID,:Quantity,:Amount )", with Quantity and
                                ' Amount bound as Decimal values.
                                insertcommand = insertcommand & ColCmd & " ) VALUES ( " & ValCmd & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = insertcommand
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Catch ex As Exception
                            ' A failed item line is logged under its own TxnLineID, and the
                            ' remaining lines of the check are still written.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & itemLineRet.TxnLineID & ". " & insertcommand & " " & ex.Message, gMyName, False)
                            NewError("ItemLineRet", "Populating Oracle  db", ex.Message, itemLineRet.TxnLineID, Nothing)

                        End Try
                    Next
                Else
                    ' As in the other passes, an empty list still triggers the itemlineret delete
                    ' keyed by the check's TxnID.
                    DeleteChildRecordFromDB("itemlineret", iCheck.TxnID)
                End If
            Next

            ' This pass runs after the item line pass, and both write into itemlineret: the
            ' earlier pass writes the check's own item lines, and this one writes the lines nested
            ' in each group.
            For Each iCheck As Check In _checkList
                If iCheck.itemGroupLineRetList.Count > 0 Then
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        ' A cancel here leaves the three earlier passes complete. Every linked,
                        ' expense and item line row already written stays in the database.
                        Exit Sub
                    End If

                    ' Same pattern for item group lines. The nested item lines get a separate
                    ' delete call keyed by each group line's TxnLineID.
                    DeleteChildRecordFromDB("itemgrouplineret", iCheck.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim i As Long = 0

                    ' count covers group lines only. Their nested item lines do not add to the
                    ' progress total.
                    Dim count As Long = iCheck.itemGroupLineRetList.Count

                    ' Each group line writes its own row first and then its nested item lines, so
                    ' the group row always exists before its lines are attempted.
                    For Each itemGroupLineRet As ItemGroupLineRet In iCheck.itemGroupLineRetList

                        Try
                            i = i + 1
                            ' Progress advances once per group line, however many nested item
                            ' lines that group holds.
                            RaiseEvent RecordEvent(i, count)

                            ColCmd = ""
                            ValCmd = ""
                            insertcommand = "INSERT INTO itemgrouplineret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                If itemGroupLineRet.TxnLineID <> "" Then
                                    ' TxnLineID leads the group line's column list and is also the
                                    ' key for the nested itemlineret delete further down.
                                    .Parameters.Add(New OracleParameter("TxnLineID", itemGroupLineRet.TxnLineID))
                                    ColCmd = ColCmd & "TxnLineID"
                                    ValCmd = ValCmd & ":TxnLineID"
                                End If
                                If itemGroupLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", itemGroupLineRet.ItemRef_ListID))
                                    ColCmd = ColCmd & ",ItemRef_ListID"
                                    ValCmd = ValCmd & ",:ItemRef_ListID"
                                End If
                                If itemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", itemGroupLineRet.ItemRef_FullName))
                                    ColCmd = ColCmd & ",ItemRef_FullName"
                                    ValCmd = ValCmd & ",:ItemRef_FullName"
                                End If
                                If itemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    ' The item group reference pair is written only for group
                                    ' lines. The item line inserts have no such columns.
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", itemGroupLineRet.ItemGroupRef_ListID))
                                    ColCmd = ColCmd & ",ItemGroupRef_ListID"
                                    ValCmd = ValCmd & ",:ItemGroupRef_ListID"
                                End If
                                If itemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", itemGroupLineRet.ItemGroupRef_FullName))
                                    ColCmd = ColCmd & ",ItemGroupRef_FullName"
                                    ValCmd = ValCmd & ",:ItemGroupRef_FullName"
                                End If
                                ' As with item lines, Desc goes into the Description column.
                                If itemGroupLineRet.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", itemGroupLineRet.Desc))
                                    ColCmd = ColCmd & ",Description"
                                    ValCmd = ValCmd & ",:Description"
                                End If

                                ' Quantity on the group line is parsed the same way, and a failure
                                ' here also skips every nested line of the group.
                                If itemGroupLineRet.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemGroupLineRet.Quantity, System.Globalization.CultureInfo.InvariantCulture)))
                                    ColCmd = ColCmd & ",Quantity"
                                    ValCmd = ValCmd & ",:Quantity"
                                End If

                                If itemGroupLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", itemGroupLineRet.UnitOfMeasure))
                                    ColCmd = ColCmd & ",UnitOfMeasure"
                                    ValCmd = ValCmd & ",:UnitOfMeasure"
                                End If
                                If itemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", itemGroupLineRet.OverrideUOMSetRef_ListID))
                                    ColCmd = ColCmd & ",OverrideUOMSetRef_ListID"
                                    ValCmd = ValCmd & ",:OverrideUOMSetRef_ListID"
                                End If
                                If itemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", itemGroupLineRet.OverrideUOMSetRef_FullName))
                                    ColCmd = ColCmd & ",OverrideUOMSetRef_FullName"
                                    ValCmd = ValCmd & ",:OverrideUOMSetRef_FullName"
                                End If

                                ' TotalAmount is converted with the invariant culture like every
                                ' other amount, and text that cannot be parsed throws into the
                                ' group line's Catch.
                                If itemGroupLineRet.TotalAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(itemGroupLineRet.TotalAmount, System.Globalization.CultureInfo.InvariantCulture)))
                                    ColCmd = ColCmd & ",TotalAmount"
                                    ValCmd = ValCmd & ",:TotalAmount"
                                End If
                                If itemGroupLineRet.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", itemGroupLineRet.CustomField1))
                                    ColCmd = ColCmd & ",CustomField1"
                                    ValCmd = ValCmd & ",:CustomField1"
                                End If
                                If itemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", itemGroupLineRet.CustomField2))
                                    ColCmd = ColCmd & ",CustomField2"
                                    ValCmd = ValCmd & ",:CustomField2"
                                End If
                                If itemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", itemGroupLineRet.CustomField3))
                                    ColCmd = ColCmd & ",CustomField3"
                                    ValCmd = ValCmd & ",:CustomField3"
                                End If
                                If itemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", itemGroupLineRet.CustomField4))
                                    ColCmd = ColCmd & ",CustomField4"
                                    ValCmd = ValCmd & ",:CustomField4"
                                End If
                                If itemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", itemGroupLineRet.CustomField5))
                                    ColCmd = ColCmd & ",CustomField5"
                                    ValCmd = ValCmd & ",:CustomField5"
                                End If
                                If itemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", itemGroupLineRet.CustomField6))
                                    ColCmd = ColCmd & ",CustomField6"
                                    ValCmd = ValCmd & ",:CustomField6"
                                End If
                                If itemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", itemGroupLineRet.CustomField7))
                                    ColCmd = ColCmd & ",CustomField7"
                                    ValCmd = ValCmd & ",:CustomField7"
                                End If
                                If itemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", itemGroupLineRet.CustomField8))
                                    ColCmd = ColCmd & ",CustomField8"
                                    ValCmd = ValCmd & ",:CustomField8"
                                End If
                                If itemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", itemGroupLineRet.CustomField9))
                                    ColCmd = ColCmd & ",CustomField9"
                                    ValCmd = ValCmd & ",:CustomField9"
                                End If
                                If itemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", itemGroupLineRet.CustomField10))
                                    ColCmd = ColCmd & ",CustomField10"
                                    ValCmd = ValCmd & ",:CustomField10"
                                End If
                                If itemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", itemGroupLineRet.CustomField11))
                                    ColCmd = ColCmd & ",CustomField11"
                                    ValCmd = ValCmd & ",:CustomField11"
                                End If
                                If itemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", itemGroupLineRet.CustomField12))
                                    ColCmd = ColCmd & ",CustomField12"
                                    ValCmd = ValCmd & ",:CustomField12"
                                End If
                                If itemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", itemGroupLineRet.CustomField13))
                                    ColCmd = ColCmd & ",CustomField13"
                                    ValCmd = ValCmd & ",:CustomField13"
                                End If
                                If itemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", itemGroupLineRet.CustomField14))
                                    ColCmd = ColCmd & ",CustomField14"
                                    ValCmd = ValCmd & ",:CustomField14"
                                End If
                                If itemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", itemGroupLineRet.CustomField15))
                                    ColCmd = ColCmd & ",CustomField15"
                                    ValCmd = ValCmd & ",:CustomField15"
                                End If
                                If itemGroupLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemGroupLineRet.PARENT_IDKEY))
                                    ColCmd = ColCmd & ",PARENT_IDKEY"
                                    ValCmd = ValCmd & ",:PARENT_IDKEY"
                                End If

                                If CStr(itemGroupLineRet.SeqNum) <> "" Then
                                    .Parameters.Add(New OracleParameter("SeqNum", itemGroupLineRet.SeqNum))
                                    ColCmd = ColCmd & ",SeqNum"
                                    ValCmd = ValCmd & ",:SeqNum"
                                End If


                                ' Example: a group line with TxnLineID and TotalAmount filled
                                ' gives "INSERT INTO itemgrouplineret ( TxnLineID,TotalAmount )
                                ' VALUES ( :TxnLineID,:TotalAmount )".
                                insertcommand = insertcommand & ColCmd & " ) VALUES ( " & ValCmd & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = insertcommand
                            End With
                            ' The group row is inserted before its nested lines. If this insert
                            ' throws, the nested delete and every nested insert for this group are
                            ' skipped.
                            commandOracle.ExecuteNonQuery()
                            ' The group command is disposed here, before the nested loop puts a
                            ' fresh command into commandOracle.
                            commandOracle.Dispose()

                            ' Inside the item group pass, the delete for itemlineret is keyed by
                            ' the group line's TxnLineID, not by the check's TxnID. Unlike the
                            ' check-level delete calls, it is inside the Try, so a failure here
                            ' skips only this group line.
                            DeleteChildRecordFromDB("itemlineret", itemGroupLineRet.TxnLineID)

                            ' The nested item lines share the group line's Try. If one nested
                            ' insert throws, the remaining lines of that group are not written,
                            ' and the error is logged against the group line. If the group row
                            ' itself fails, none of its nested lines are attempted.
                            For Each iItemlinereti As ItemLineRet In itemGroupLineRet.itemLineRetList

                                ' The shared strings are reset for each nested line, overwriting
                                ' the group line's SQL. From this point on, the Catch logs nested
                                ' SQL, not the group insert.
                                ColCmd = ""
                                ValCmd = ""
                                insertcommand = "INSERT INTO itemlineret ( "
                                ' Each nested line gets its own command, built and disposed inside
                                ' the loop.
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' The nested lines use the same column set and the same order
                                    ' as the item line pass above. A column added there must be
                                    ' added here too, or rows from the two paths will differ.
                                    If iItemlinereti.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", iItemlinereti.TxnLineID))
                                        ColCmd = ColCmd & "TxnLineID"
                                        ValCmd = ValCmd & ":TxnLineID"
                                    End If
                                    If iItemlinereti.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", iItemlinereti.ItemRef_ListID))
                                        ColCmd = ColCmd & ",ItemRef_ListID"
                                        ValCmd = ValCmd & ",:ItemRef_ListID"
                                    End If
                                    If iItemlinereti.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", iItemlinereti.ItemRef_FullName))
                                        ColCmd = ColCmd & ",ItemRef_FullName"
                                        ValCmd = ValCmd & ",:ItemRef_FullName"
                                    End If
                                    If iItemlinereti.SalesRepRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID", iItemlinereti.SalesRepRef_ListID))
                                        ColCmd = ColCmd & ",SalesRepRef_ListID"
                                        ValCmd = ValCmd & ",:SalesRepRef_ListID"
                                    End If
                                    If iItemlinereti.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName", iItemlinereti.SalesRepRef_FullName))
                                        ColCmd = ColCmd & ",SalesRepRef_FullName"
                                        ValCmd = ValCmd & ",:SalesRepRef_FullName"
                                    End If
                                    If iItemlinereti.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", iItemlinereti.InvSiteRef_ListID))
                                        ColCmd = ColCmd & ",InvSiteRef_ListID"
                                        ValCmd = ValCmd & ",:InvSiteRef_ListID"
                                    End If
                                    If iItemlinereti.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", iItemlinereti.InvSiteRef_FullName))
                                        ColCmd = ColCmd & ",InvSiteRef_FullName"
                                        ValCmd = ValCmd & ",:InvSiteRef_FullName"
                                    End If
                                    If iItemlinereti.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", iItemlinereti.InvSiteLocRef_ListID))
                                        ColCmd = ColCmd & ",InvSiteLocRef_ListID"
                                        ValCmd = ValCmd & ",:InvSiteLocRef_ListID"
                                    End If
                                    If iItemlinereti.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", iItemlinereti.InvSiteLocRef_FullName))
                                        ColCmd = ColCmd & ",InvSiteLocRef_FullName"
                                        ValCmd = ValCmd & ",:InvSiteLocRef_FullName"
                                    End If
                                    If iItemlinereti.SerialNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber", iItemlinereti.SerialNumber))
                                        ColCmd = ColCmd & ",SerialNumber"
                                        ValCmd = ValCmd & ",:SerialNumber"
                                    End If
                                    If iItemlinereti.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", iItemlinereti.LotNumber))
                                        ColCmd = ColCmd & ",LotNumber"
                                        ValCmd = ValCmd & ",:LotNumber"
                                    End If
                                    If iItemlinereti.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", iItemlinereti.Desc))
                                        ColCmd = ColCmd & ",Description"
                                        ValCmd = ValCmd & ",:Description"
                                    End If

                                    If iItemlinereti.Quantity <> "" Then
                                        ' Nested quantities use the same invariant parse. A
                                        ' failure here throws into the group line's Catch and
                                        ' stops the rest of that group's lines.
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(iItemlinereti.Quantity, System.Globalization.CultureInfo.InvariantCulture)))
                                        ColCmd = ColCmd & ",Quantity"
                                        ValCmd = ValCmd & ",:Quantity"
                                    End If

                                    If iItemlinereti.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", iItemlinereti.UnitOfMeasure))
                                        ColCmd = ColCmd & ",UnitOfMeasure"
                                        ValCmd = ValCmd & ",:UnitOfMeasure"
                                    End If
                                    If iItemlinereti.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", iItemlinereti.OverrideUOMSetRef_ListID))
                                        ColCmd = ColCmd & ",OverrideUOMSetRef_ListID"
                                        ValCmd = ValCmd & ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If iItemlinereti.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", iItemlinereti.OverrideUOMSetRef_FullName))
                                        ColCmd = ColCmd & ",OverrideUOMSetRef_FullName"
                                        ValCmd = ValCmd & ",:OverrideUOMSetRef_FullName"
                                    End If
                                    If iItemlinereti.Cost <> "" Then
                                        .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(iItemlinereti.Cost, System.Globalization.CultureInfo.InvariantCulture)))
                                        ColCmd = ColCmd & ",Cost"
                                        ValCmd = ValCmd & ",:Cost"
                                    End If
                                    If iItemlinereti.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(iItemlinereti.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                                        ColCmd = ColCmd & ",Amount"
                                        ValCmd = ValCmd & ",:Amount"
                                    End If
                                    If iItemlinereti.CustomerRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", iItemlinereti.CustomerRef_ListID))
                                        ColCmd = ColCmd & ",CustomerRef_ListID"
                                        ValCmd = ValCmd & ",:CustomerRef_ListID"
                                    End If
                                    If iItemlinereti.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", iItemlinereti.CustomerRef_FullName))
                                        ColCmd = ColCmd & ",CustomerRef_FullName"
                                        ValCmd = ValCmd & ",:CustomerRef_FullName"
                                    End If
                                    If iItemlinereti.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", iItemlinereti.ClassRef_ListID))
                                        ColCmd = ColCmd & ",ClassRef_ListID"
                                        ValCmd = ValCmd & ",:ClassRef_ListID"
                                    End If
                                    If iItemlinereti.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", iItemlinereti.ClassRef_FullName))
                                        ColCmd = ColCmd & ",ClassRef_FullName"
                                        ValCmd = ValCmd & ",:ClassRef_FullName"
                                    End If
                                    If iItemlinereti.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", iItemlinereti.SalesTaxCodeRef_ListID))
                                        ColCmd = ColCmd & ",SalesTaxCodeRef_ListID"
                                        ValCmd = ValCmd & ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If iItemlinereti.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", iItemlinereti.SalesTaxCodeRef_FullName))
                                        ColCmd = ColCmd & ",SalesTaxCodeRef_FullName"
                                        ValCmd = ValCmd & ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If iItemlinereti.BillableStatus <> "" Then
                                        .Parameters.Add(New OracleParameter("BillableStatus", iItemlinereti.BillableStatus))
                                        ColCmd = ColCmd & ",BillableStatus"
                                        ValCmd = ValCmd & ",:BillableStatus"
                                    End If
                                    If iItemlinereti.LinkedTxnID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnID", iItemlinereti.LinkedTxnID))
                                        ColCmd = ColCmd & ",LinkedTxnID"
                                        ValCmd = ValCmd & ",:LinkedTxnID"
                                    End If
                                    If iItemlinereti.LinkedTxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnLineID", iItemlinereti.LinkedTxnLineID))
                                        ColCmd = ColCmd & ",LinkedTxnLineID"
                                        ValCmd = ValCmd & ",:LinkedTxnLineID"
                                    End If
                                    If iItemlinereti.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", iItemlinereti.CustomField1))
                                        ColCmd = ColCmd & ",CustomField1"
                                        ValCmd = ValCmd & ",:CustomField1"
                                    End If
                                    If iItemlinereti.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", iItemlinereti.CustomField2))
                                        ColCmd = ColCmd & ",CustomField2"
                                        ValCmd = ValCmd & ",:CustomField2"
                                    End If
                                    If iItemlinereti.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", iItemlinereti.CustomField3))
                                        ColCmd = ColCmd & ",CustomField3"
                                        ValCmd = ValCmd & ",:CustomField3"
                                    End If
                                    If iItemlinereti.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", iItemlinereti.CustomField4))
                                        ColCmd = ColCmd & ",CustomField4"
                                        ValCmd = ValCmd & ",:CustomField4"
                                    End If
                                    If iItemlinereti.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", iItemlinereti.CustomField5))
                                        ColCmd = ColCmd & ",CustomField5"
                                        ValCmd = ValCmd & ",:CustomField5"
                                    End If
                                    If iItemlinereti.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", iItemlinereti.CustomField6))
                                        ColCmd = ColCmd & ",CustomField6"
                                        ValCmd = ValCmd & ",:CustomField6"
                                    End If
                                    If iItemlinereti.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", iItemlinereti.CustomField7))
                                        ColCmd = ColCmd & ",CustomField7"
                                        ValCmd = ValCmd & ",:CustomField7"
                                    End If
                                    If iItemlinereti.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", iItemlinereti.CustomField8))
                                        ColCmd = ColCmd & ",CustomField8"
                                        ValCmd = ValCmd & ",:CustomField8"
                                    End If
                                    If iItemlinereti.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", iItemlinereti.CustomField9))
                                        ColCmd = ColCmd & ",CustomField9"
                                        ValCmd = ValCmd & ",:CustomField9"
                                    End If
                                    If iItemlinereti.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", iItemlinereti.CustomField10))
                                        ColCmd = ColCmd & ",CustomField10"
                                        ValCmd = ValCmd & ",:CustomField10"
                                    End If
                                    If iItemlinereti.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", iItemlinereti.CustomField11))
                                        ColCmd = ColCmd & ",CustomField11"
                                        ValCmd = ValCmd & ",:CustomField11"
                                    End If
                                    If iItemlinereti.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", iItemlinereti.CustomField12))
                                        ColCmd = ColCmd & ",CustomField12"
                                        ValCmd = ValCmd & ",:CustomField12"
                                    End If
                                    If iItemlinereti.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", iItemlinereti.CustomField13))
                                        ColCmd = ColCmd & ",CustomField13"
                                        ValCmd = ValCmd & ",:CustomField13"
                                    End If
                                    If iItemlinereti.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", iItemlinereti.CustomField14))
                                        ColCmd = ColCmd & ",CustomField14"
                                        ValCmd = ValCmd & ",:CustomField14"
                                    End If
                                    If iItemlinereti.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", iItemlinereti.CustomField15))
                                        ColCmd = ColCmd & ",CustomField15"
                                        ValCmd = ValCmd & ",:CustomField15"
                                    End If
                                    If iItemlinereti.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", iItemlinereti.PARENT_IDKEY))
                                        ColCmd = ColCmd & ",PARENT_IDKEY"
                                        ValCmd = ValCmd & ",:PARENT_IDKEY"
                                    End If
                                    ' Nested lines carry GroupPARENT_IDKEY. It comes from the line
                                    ' object, not from itemGroupLineRet.TxnLineID, even though the
                                    ' delete above is keyed by the latter.
                                    If iItemlinereti.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", iItemlinereti.GroupPARENT_IDKEY))
                                        ColCmd = ColCmd & ",GroupPARENT_IDKEY"
                                        ValCmd = ValCmd & ",:GroupPARENT_IDKEY"
                                    End If
                                    If CStr(iItemlinereti.SeqNum) <> "" Then
                                        .Parameters.Add(New OracleParameter("SeqNum", iItemlinereti.SeqNum))
                                        ColCmd = ColCmd & ",SeqNum"
                                        ValCmd = ValCmd & ",:SeqNum"
                                    End If


                                    ' This text is built from the same column order as the item
                                    ' line pass, so a nested row and a top-level row with the same
                                    ' filled fields produce identical SQL, apart from
                                    ' GroupPARENT_IDKEY.
                                    insertcommand = insertcommand & ColCmd & " ) VALUES ( " & ValCmd & " )"

                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = insertcommand
                                End With
                                ' Nested lines raise no progress event and check no cancel flag. A
                                ' group with many lines runs through before the next cancel check.
                                commandOracle.ExecuteNonQuery()
                                ' If ExecuteNonQuery above throws, this Dispose is skipped and the
                                ' Catch disposes the nested command.
                                commandOracle.Dispose()
                            Next
                        Catch ex As Exception
                            ' Any failure in the group row or in one of its nested lines is
                            ' reported here under the group line's TxnLineID with the table name
                            ' "ItemGroupLine". The logged SQL is the last statement built, which
                            ' may be a nested item line insert.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            ' Only the group line's TxnLineID is logged. The nested line's own
                            ' TxnLineID can be read only from the logged SQL text, and only when
                            ' the failure came after its parameters were bound.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & itemGroupLineRet.TxnLineID & ". " & insertcommand & " " & ex.Message, gMyName, False)
                            NewError("ItemGroupLine", "Populating Oracle  db", ex.Message, itemGroupLineRet.TxnLineID, Nothing)

                        End Try
                    Next
                Else
                    ' A check with no group lines gets only the itemgrouplineret delete. No
                    ' itemlineret delete keyed by a group line runs for it.
                    DeleteChildRecordFromDB("itemgrouplineret", iCheck.TxnID)
                End If
            Next

        End If


    End Sub


End Class
