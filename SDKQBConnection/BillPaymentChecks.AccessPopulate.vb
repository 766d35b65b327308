' Copies a list of bill payment checks into Access tables over the shared OleDb connection, in two
' passes. The first pass writes each payment to billpaymentcheck. It uses UPDATE when a row with
' the same TxnID already exists and INSERT otherwise, and builds each statement only from fields
' that hold text. The second pass runs only when sub-table population is on, and it replaces each
' payment's appliedtotxnret rows by deleting and then reinserting them. Both passes reuse the
' class-level commandAccess, raise status and progress events, stop at once when gCancel is set,
' and log a failing record before going on to the next.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Partial Public Class BillPaymentChecks

    ''' <summary>
    ''' oConnAccess must already be open, because every command here runs on it and OleDb will not
    ''' execute on a closed connection. All parent rows are written before any child row. A cancel
    ''' during the first pass therefore returns before any appliedtotxnret row for this list is
    ''' touched. An empty list returns without doing anything.
    ''' </summary>
    Private Sub AccessPopulate(_billPaymentCheckList As List(Of BillPaymentCheck))

        Dim filter As String = ""
        ' Declared outside the loops so the Catch blocks can log it. Until a branch reassigns it,
        ' it still holds the previous record's statement, so an error in the existence lookup logs
        ' that earlier SQL, or an empty string for the first record.
        Dim sql As String = ""
        ' The column list and the placeholder list are built in step, so the nth column always
        ' pairs with the nth placeholder in the final INSERT.
        Dim sqlc As String = ""
        Dim sqlv As String = ""
        ' Object because ExecuteScalar returns Object; with Option Strict Off, the later Count > 0
        ' is resolved at run time against the boxed number. It lives outside the loop, so when the
        ' lookup runs it is refreshed for each record, and otherwise it keeps its last value.
        Dim Count As Object = 0


        ' First pass: each payment becomes exactly one UPDATE or one INSERT, and a failure on one
        ' payment does not stop the others.
        For Each a In _billPaymentCheckList

            ' The Try covers the lookup as well as the write, so a failed existence check also
            ' skips only this record.
            Try

                RaiseEvent StatusEvent("Sending to database: BillPaymentCheck")
                ' Incremented before the cancel check and before the write, so it counts records
                ' attempted, including ones that later fail. With gtotalRecord it forms the (sent,
                ' total) pair that RecordEvent reports.
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Checked once per record before any SQL is built, so a cancel never runs a
                ' half-built statement. Exit Sub also skips the whole sub-table pass for this
                ' list.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The existence lookup runs only when one of these settings holds or a refresh is
                ' writing. Otherwise Count keeps its initial 0, and every record goes down the
                ' INSERT branch.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) always returns one numeric row, so Count holds a number here and
                    ' never DBNull.
                    filter = "SELECT COUNT(*) FROM billpaymentcheck WHERE TxnID = @TxnID"
                    ' commandAccess is a class-level field shared by every statement in this
                    ' method, so the previous command is disposed before a new one replaces it.
                    If commandAccess IsNot Nothing Then commandAccess.Dispose()
                    commandAccess = New OleDbCommand(filter, oConnAccess)
                    ' TxnID is bound as a parameter value, so quotes or other characters in it do
                    ' not change the SQL text.
                    commandAccess.Parameters.AddWithValue("@TxnID", a.TxnID)
                    Count = commandAccess.ExecuteScalar
                End If

                ' Any positive count takes the UPDATE path. If several rows shared the TxnID, the
                ' WHERE clause below would update all of them.
                If Count > 0 Then


                    ' Only non-empty fields are assigned, so an UPDATE never blanks a column the
                    ' incoming record left empty. A field that is Nothing also compares equal to
                    ' "" in Visual Basic and is skipped the same way.
                    sql = "UPDATE billpaymentcheck Set "

                    If commandAccess IsNot Nothing Then commandAccess.Dispose()
                    commandAccess = New OleDbCommand
                    ' OleDb binds parameters by position, not by name. Each AddWithValue must
                    ' therefore come in the same order as its placeholder in the SQL text, and
                    ' every block below appends both together to keep that order.
                    With commandAccess

                        .Parameters.Clear()

                        ' TimeCreated is the only assignment written without a leading comma. When
                        ' it is absent, the first field appended starts with a comma, which the
                        ' Replace call below removes.
                        If a.TimeCreated <> "" Then
                            ' Dates are parsed with the current thread culture, unlike the
                            ' decimals below, which use the invariant culture. A string that will
                            ' not parse throws, and the whole record is logged and skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(a.TimeCreated))
                            sql = sql & "TimeCreated=@TimeCreated"
                        End If

                        ' Every later field begins with a comma, so the assignments stay separated
                        ' however many earlier fields were skipped.
                        If a.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(a.TimeModified))
                            sql = sql & ",TimeModified=@TimeModified"
                        End If

                        If a.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", a.EditSequence)
                            sql = sql & ",EditSequence=@EditSequence"
                        End If

                        If a.TxnNumber <> "" Then
                            ' Integer.Parse accepts only an integral string within Int32 range.
                            ' "12.5" or a value above 2147483647 throws, and the record is
                            ' skipped.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(a.TxnNumber))
                            sql = sql & ",TxnNumber=@TxnNumber"
                        End If

                        If a.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", a.PayeeEntityRef_ListID)
                            sql = sql & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If

                        If a.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", a.PayeeEntityRef_FullName)
                            sql = sql & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If

                        If a.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", a.APAccountRef_ListID)
                            sql = sql & ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If

                        If a.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", a.APAccountRef_FullName)
                            sql = sql & ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If

                        If a.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(a.TxnDate))
                            sql = sql & ",TxnDate=@TxnDate"
                        End If

                        If a.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", a.BankAccountRef_ListID)
                            sql = sql & ",BankAccountRef_ListID=@BankAccountRef_ListID"
                        End If

                        If a.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", a.BankAccountRef_FullName)
                            sql = sql & ",BankAccountRef_FullName=@BankAccountRef_FullName"
                        End If

                        If a.Amount <> "" Then
                            ' InvariantCulture makes "1234.56" parse with the dot as the decimal
                            ' separator whatever the machine's regional settings, where a
                            ' comma-decimal culture would otherwise misread it.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(a.Amount, Globalization.CultureInfo.InvariantCulture))
                            sql = sql & ",Amount=@Amount"
                        End If

                        If a.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", a.CurrencyRef_ListID)
                            sql = sql & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If a.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", a.CurrencyRef_FullName)
                            sql = sql & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If a.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(a.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sql = sql & ",ExchangeRate=@ExchangeRate"
                        End If

                        If a.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(a.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sql = sql & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        If a.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", a.RefNumber)
                            sql = sql & ",RefNumber=@RefNumber"
                        End If

                        If a.Memo <> "" Then
                            ' The column name is bracketed because Memo is an Access SQL keyword
                            ' (a field type), and without brackets the statement would not parse.
                            .Parameters.AddWithValue("@FooMemo", a.Memo)
                            sql = sql & ",[Memo]=@FooMemo"
                        End If

                        If a.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", a.Address_Addr1)
                            sql = sql & ",Address_Addr1=@Address_Addr1"
                        End If

                        If a.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", a.Address_Addr2)
                            sql = sql & ",Address_Addr2=@Address_Addr2"
                        End If

                        If a.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", a.Address_Addr3)
                            sql = sql & ",Address_Addr3=@Address_Addr3"
                        End If

                        If a.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", a.Address_Addr4)
                            sql = sql & ",Address_Addr4=@Address_Addr4"
                        End If

                        If a.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", a.Address_Addr5)
                            sql = sql & ",Address_Addr5=@Address_Addr5"
                        End If

                        If a.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", a.Address_City)
                            sql = sql & ",Address_City=@Address_City"
                        End If

                        If a.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", a.Address_State)
                            sql = sql & ",Address_State=@Address_State"
                        End If

                        If a.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", a.Address_PostalCode)
                            sql = sql & ",Address_PostalCode=@Address_PostalCode"
                        End If

                        If a.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", a.Address_Country)
                            sql = sql & ",Address_Country=@Address_Country"
                        End If

                        If a.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", a.Address_Note)
                            sql = sql & ",Address_Note=@Address_Note"
                        End If

                        If a.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean on a string accepts only "true" or "false" in any
                            ' letter case. A value such as "1" or "Y" throws, and the record is
                            ' skipped.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(a.IsToBePrinted))
                            sql = sql & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If a.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", a.ExternalGUID)
                            sql = sql & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' LSData is written on every update regardless of the incoming record, so
                        ' any value already in that column is replaced with an empty string. The
                        ' INSERT path never writes it.
                        .Parameters.AddWithValue("@LSData", "")
                        sql = sql & ",LSData=@LSData"

                        ' UserData is assigned only when present, so an update with no user data
                        ' keeps whatever the row already holds.
                        If a.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", a.UserData)
                            sql = sql & ",UserData=@UserData"
                        End If

                        ' Added last because the WHERE placeholder is last in the text. If()
                        ' passes an empty string instead of Nothing when TxnID is missing.
                        .Parameters.AddWithValue("@TxnID", If(a.TxnID, ""))
                        sql = sql & " WHERE TxnID=@TxnID"

                        ' The command was created without a connection, so it is attached here,
                        ' just before the text is set and executed.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' With no TimeCreated but a TimeModified, the text reads "UPDATE
                        ' billpaymentcheck Set ,TimeModified=@TimeModified...", and this turns it
                        ' into "Set TimeModified=...". Because LSData is always appended, the SET
                        ' list is never empty.
                        sql = sql.Replace("Set ,", "Set ")
                        .CommandText = sql

                    End With

                    ' gRowsUpdated counts statements run, one per record, not rows affected; the
                    ' row count that ExecuteNonQuery returns is not read.
                    commandAccess.ExecuteNonQuery()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1

                Else

                    ' Cleared for each record so that one record's columns never carry over into
                    ' the next INSERT.
                    sqlc = ""
                    sqlv = ""

                    sql = "INSERT INTO billpaymentcheck ( "

                    ' Same disposal rule as in the UPDATE branch: the field holds only one live
                    ' command at a time.
                    If commandAccess IsNot Nothing Then commandAccess.Dispose()
                    commandAccess = New OleDbCommand
                    With commandAccess

                        .Parameters.Clear()

                        ' TxnID is the only column appended without a leading comma, so it opens
                        ' the column list. The other columns follow in the same order as in the
                        ' UPDATE branch.
                        If a.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", a.TxnID)
                            sqlc = sqlc & "TxnID"
                            sqlv = sqlv & "@TxnID"
                        End If

                        If a.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(a.TimeCreated))
                            sqlc = sqlc & ",TimeCreated"
                            sqlv = sqlv & ",@TimeCreated"
                        End If

                        If a.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(a.TimeModified))
                            sqlc = sqlc & ",TimeModified"
                            sqlv = sqlv & ",@TimeModified"
                        End If

                        If a.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", a.EditSequence)
                            sqlc = sqlc & ",EditSequence"
                            sqlv = sqlv & ",@EditSequence"
                        End If

                        If a.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(a.TxnNumber))
                            sqlc = sqlc & ",TxnNumber"
                            sqlv = sqlv & ",@TxnNumber"
                        End If

                        If a.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", a.PayeeEntityRef_ListID)
                            sqlc = sqlc & ",PayeeEntityRef_ListID"
                            sqlv = sqlv & ",@PayeeEntityRef_ListID"
                        End If

                        If a.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", a.PayeeEntityRef_FullName)
                            sqlc = sqlc & ",PayeeEntityRef_FullName"
                            sqlv = sqlv & ",@PayeeEntityRef_FullName"
                        End If

                        If a.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", a.APAccountRef_ListID)
                            sqlc = sqlc & ",APAccountRef_ListID"
                            sqlv = sqlv & ",@APAccountRef_ListID"
                        End If

                        If a.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", a.APAccountRef_FullName)
                            sqlc = sqlc & ",APAccountRef_FullName"
                            sqlv = sqlv & ",@APAccountRef_FullName"
                        End If

                        If a.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(a.TxnDate))
                            sqlc = sqlc & ",TxnDate"
                            sqlv = sqlv & ",@TxnDate"
                        End If

                        If a.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", a.BankAccountRef_ListID)
                            sqlc = sqlc & ",BankAccountRef_ListID"
                            sqlv = sqlv & ",@BankAccountRef_ListID"
                        End If

                        If a.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", a.BankAccountRef_FullName)
                            sqlc = sqlc & ",BankAccountRef_FullName"
                            sqlv = sqlv & ",@BankAccountRef_FullName"
                        End If

                        If a.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(a.Amount, Globalization.CultureInfo.InvariantCulture))
                            sqlc = sqlc & ",Amount"
                            sqlv = sqlv & ",@Amount"
                        End If

                        If a.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", a.CurrencyRef_ListID)
                            sqlc = sqlc & ",CurrencyRef_ListID"
                            sqlv = sqlv & ",@CurrencyRef_ListID"
                        End If

                        If a.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", a.CurrencyRef_FullName)
                            sqlc = sqlc & ",CurrencyRef_FullName"
                            sqlv = sqlv & ",@CurrencyRef_FullName"
                        End If

                        If a.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(a.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlc = sqlc & ",ExchangeRate"
                            sqlv = sqlv & ",@ExchangeRate"
                        End If

                        If a.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(a.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlc = sqlc & ",AmountInHomeCurrency"
                            sqlv = sqlv & ",@AmountInHomeCurrency"
                        End If

                        If a.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", a.RefNumber)
                            sqlc = sqlc & ",RefNumber"
                            sqlv = sqlv & ",@RefNumber"
                        End If

                        ' Bracketed here for the same keyword reason as in the UPDATE.
                        If a.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", a.Memo)
                            sqlc = sqlc & ",[Memo]"
                            sqlv = sqlv & ",@FooMemo"
                        End If

                        If a.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", a.Address_Addr1)
                            sqlc = sqlc & ",Address_Addr1"
                            sqlv = sqlv & ",@Address_Addr1"
                        End If

                        If a.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", a.Address_Addr2)
                            sqlc = sqlc & ",Address_Addr2"
                            sqlv = sqlv & ",@Address_Addr2"
                        End If

                        If a.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", a.Address_Addr3)
                            sqlc = sqlc & ",Address_Addr3"
                            sqlv = sqlv & ",@Address_Addr3"
                        End If

                        If a.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", a.Address_Addr4)
                            sqlc = sqlc & ",Address_Addr4"
                            sqlv = sqlv & ",@Address_Addr4"
                        End If

                        If a.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", a.Address_Addr5)
                            sqlc = sqlc & ",Address_Addr5"
                            sqlv = sqlv & ",@Address_Addr5"
                        End If

                        If a.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", a.Address_City)
                            sqlc = sqlc & ",Address_City"
                            sqlv = sqlv & ",@Address_City"
                        End If

                        If a.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", a.Address_State)
                            sqlc = sqlc & ",Address_State"
                            sqlv = sqlv & ",@Address_State"
                        End If

                        If a.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", a.Address_PostalCode)
                            sqlc = sqlc & ",Address_PostalCode"
                            sqlv = sqlv & ",@Address_PostalCode"
                        End If

                        If a.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", a.Address_Country)
                            sqlc = sqlc & ",Address_Country"
                            sqlv = sqlv & ",@Address_Country"
                        End If

                        If a.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", a.Address_Note)
                            sqlc = sqlc & ",Address_Note"
                            sqlv = sqlv & ",@Address_Note"
                        End If

                        If a.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(a.IsToBePrinted))
                            sqlc = sqlc & ",IsToBePrinted"
                            sqlv = sqlv & ",@IsToBePrinted"
                        End If

                        If a.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", a.ExternalGUID)
                            sqlc = sqlc & ",ExternalGUID"
                            sqlv = sqlv & ",@ExternalGUID"
                        End If

                        ' UserData is written only when present, and LSData is not part of the
                        ' INSERT at all.
                        If a.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", a.UserData)
                            sqlc = sqlc & ",UserData"
                            sqlv = sqlv & ",@UserData"
                        End If

                        ' For a record holding only TxnID and Amount, the result is "INSERT INTO
                        ' billpaymentcheck ( TxnID,Amount ) VALUES ( @TxnID,@Amount )", with the
                        ' parameters added in that same order.
                        sql = sql & sqlc & " ) VALUES ( " & sqlv & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql

                    End With

                    commandAccess.ExecuteNonQuery()
                    ' Reached only after the insert succeeds, so a record that throws during
                    ' conversion or execution is not counted.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1

                End If

            Catch ex As Exception
                ' Any failure in the record lands here, from a bad conversion to a database error.
                ' sql holds whatever text was built so far. For an INSERT that failed during
                ' conversion, that is only the opening "INSERT INTO billpaymentcheck ( ".
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & a.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                ' The error is recorded against the parent table and this TxnID, and the loop
                ' moves on. Records already written earlier in the list stay written.
                NewError(TableNameQB, "Populating Access", ex.Message, a.TxnID)
            End Try

        Next

        ' sub table
        For Each a In _billPaymentCheckList

            ' Children are written for every payment in the list, including ones whose parent
            ' write failed above, because this loop does not look at the first loop's outcome.
            If gSupportSubTablesPopulate Then

                ' When a payment has no applied transactions, its existing child rows are still
                ' deleted, and no new ones are inserted.
                If a.appliedToTxnRetList.Count > 0 Then

                    ' Cancel is checked here only for payments that have applied transactions.
                    ' Payments without any go through the delete below without a cancel check.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Deleting before inserting makes this pass a replacement, so running it twice
                    ' leaves one set of rows, not two. The delete is keyed by the payment's TxnID,
                    ' while each inserted row takes its TxnID and PARENT_IDKEY from the applied
                    ' transaction itself.
                    DeleteChildRecordFromDB("appliedtotxnret", a.TxnID)

                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")

                    ' Progress restarts for each payment: with three applied transactions it
                    ' reports (1, 3), (2, 3), (3, 3), separate from the parent-level gRecordSent
                    ' count.
                    Dim num2 As Long = 0
                    Dim total As Long = a.appliedToTxnRetList.Count

                    ' z is each applied transaction of the current payment, inserted as its own
                    ' row in list order.
                    For Each z In a.appliedToTxnRetList

                        Try

                            num2 = num2 + 1
                            RaiseEvent RecordEvent(num2, total)

                            sqlc = ""
                            sqlv = ""

                            sql = "INSERT INTO appliedtotxnret ( "

                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            commandAccess = New OleDbCommand
                            With commandAccess

                                .Parameters.Clear()

                                ' As in the parent INSERT, TxnID is the only column without a
                                ' leading comma, so it opens the column list.
                                If z.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", z.TxnID)
                                    sqlc = sqlc & "TxnID"
                                    sqlv = sqlv & "@TxnID"
                                End If

                                If z.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", z.TxnType)
                                    sqlc = sqlc & ",TxnType"
                                    sqlv = sqlv & ",@TxnType"
                                End If

                                If z.TxnDate <> "" Then
                                    ' The child's TxnDate is parsed with the current culture,
                                    ' while the amount fields below use the invariant culture.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(z.TxnDate))
                                    sqlc = sqlc & ",TxnDate"
                                    sqlv = sqlv & ",@TxnDate"
                                End If

                                If z.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", z.RefNumber)
                                    sqlc = sqlc & ",RefNumber"
                                    sqlv = sqlv & ",@RefNumber"
                                End If

                                ' BalanceRemaining and the other amounts below always treat a dot
                                ' as the decimal separator, so "10.50" stays ten and a half on any
                                ' machine.
                                If z.BalanceRemaining <> "" Then
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(z.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    sqlc = sqlc & ",BalanceRemaining"
                                    sqlv = sqlv & ",@BalanceRemaining"
                                End If

                                If z.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(z.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    sqlc = sqlc & ",CreditRemaining"
                                    sqlv = sqlv & ",@CreditRemaining"
                                End If

                                If z.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(z.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    sqlc = sqlc & ",CreditRemainingInHomeCurrency"
                                    sqlv = sqlv & ",@CreditRemainingInHomeCurrency"
                                End If

                                If z.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(z.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    sqlc = sqlc & ",RefundAmountInHomeCurrency"
                                    sqlv = sqlv & ",@RefundAmountInHomeCurrency"
                                End If

                                If z.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(z.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlc = sqlc & ",Amount"
                                    sqlv = sqlv & ",@Amount"
                                End If

                                If z.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(z.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlc = sqlc & ",DiscountAmount"
                                    sqlv = sqlv & ",@DiscountAmount"
                                End If

                                If z.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", z.DiscountAccountRef_ListID)
                                    sqlc = sqlc & ",DiscountAccountRef_ListID"
                                    sqlv = sqlv & ",@DiscountAccountRef_ListID"
                                End If

                                If z.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", z.DiscountAccountRef_FullName)
                                    sqlc = sqlc & ",DiscountAccountRef_FullName"
                                    sqlv = sqlv & ",@DiscountAccountRef_FullName"
                                End If

                                If z.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", z.DiscountClassRef_ListID)
                                    sqlc = sqlc & ",DiscountClassRef_ListID"
                                    sqlv = sqlv & ",@DiscountClassRef_ListID"
                                End If

                                If z.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", z.DiscountClassRef_FullName)
                                    sqlc = sqlc & ",DiscountClassRef_FullName"
                                    sqlv = sqlv & ",@DiscountClassRef_FullName"
                                End If

                                ' PARENT_IDKEY is taken from the child object as given, not from
                                ' the payment's TxnID.
                                If z.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", z.PARENT_IDKEY)
                                    sqlc = sqlc & ",PARENT_IDKEY"
                                    sqlv = sqlv & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum is converted to text for the empty test and parsed back
                                ' to Integer. Text that is not an integer within Int32 range
                                ' throws, and only this child row is skipped.
                                If CStr(z.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(CStr(z.SeqNum)))
                                    sqlc = sqlc & ",SeqNum"
                                    sqlv = sqlv & ",@SeqNum"
                                End If

                                ' A child with TxnID, TxnType, Amount and SeqNum gives "INSERT
                                ' INTO appliedtotxnret ( TxnID,TxnType,Amount,SeqNum ) VALUES (
                                ' @TxnID,@TxnType,@Amount,@SeqNum )".
                                sql = sql & sqlc & " ) VALUES ( " & sqlv & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sql

                            End With

                            ' Child inserts are not added to gRowsAdded; only parent rows are
                            ' counted.
                            commandAccess.ExecuteNonQuery()

                        Catch ex As Exception
                            ' Errors are caught per child row, so one bad applied transaction
                            ' stops neither the rest of that payment's children nor later
                            ' payments.
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & z.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                            NewError("AppliedToTxnRet", "Populating Access", ex.Message, z.TxnID)
                        End Try

                    Next

                Else
                    DeleteChildRecordFromDB("appliedtotxnret", a.TxnID)
                End If

            End If

        Next

    End Sub

End Class
