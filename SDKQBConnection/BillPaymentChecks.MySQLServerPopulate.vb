' Writes a list of bill payment check records to the billpaymentcheck MySQL table, then rewrites
' each record's applied-to-transaction child rows in appliedtotxnret. A first pass walks the
' parents. For each one it may count existing rows by TxnID, then builds either a parameterised
' UPDATE or an INSERT that holds only the non-empty fields, converting dates, numbers and flags
' from their text form. A second pass, run only after every parent has been tried, handles the
' children when gSupportSubTablesPopulate is True. Both passes rely on state declared outside the
' method: the connection oConnMySQL, the command variable commandMySQL, the global progress and
' row counters, and the gCancel flag, which ends the whole method through CancelEvent. A failing
' row is logged and reported through NewError, and the loop moves on.
Imports Enumerations

Partial Public Class BillPaymentChecks

    '**********************************************************************************************************************************
    'Entity Populate
    '**********************************************************************************************************************************
    Private Sub MySQLServerPopulate(ByVal _billPaymentCheckList As List(Of BillPaymentCheck))
        ' Holds only the existence query; the UPDATE and INSERT text is built in sqlstmt instead.
        Dim sql As String = ""
        ' Declared outside the loop, so the Catch blocks log whatever text sqlstmt last held. If
        ' the count query throws, that is still the statement built for the previous row.
        Dim sqlstmt As String = ""
        ' sqlValue collects the INSERT column list and sqlValue2 the matching placeholders in the
        ' same order. Both are reset before every INSERT so that their positions stay paired.
        Dim sqlValue As String = ""
        Dim sqlValue2 As String = ""
        ' Typed Object because ExecuteScalar returns one. It starts at 0 and is not reset inside
        ' the loop, so when the count query is skipped the branch is chosen by the previous row's
        ' count, or by 0 (an insert) on the first row.
        Dim recordExist As Object = 0

        ' First pass, parents only. Each row has its own Try, so a failing row is logged and the
        ' loop carries on with the next one.
        For Each paymentCheck In _billPaymentCheckList
            Try
                'Status
                RaiseEvent StatusEvent("Sending to database: BillPaymentCheck")

                ' gRecordSent is raised before the cancel check, so a cancelled run has already
                ' counted the row it stopped on. RecordEvent reports it against gtotalRecord,
                ' which is set outside this method.
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Cancelling returns from the whole method. Parents not yet reached are skipped,
                ' and so is the entire child pass below, while parents already written stay in the
                ' table.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' VB's Or evaluates both operands. The existence check runs when user data fields
                ' are supported, when gAppendData is empty or when a refresh is writing.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' Counts stored rows with this TxnID. A count above zero makes the row an
                    ' UPDATE; a count of zero makes it an INSERT.
                    sql = "SELECT COUNT(*) FROM billpaymentcheck WHERE TxnID = @TxnID"
                    ' The command is bound to the shared connection oConnMySQL, which this method
                    ' never opens or closes, so that connection must already be open.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sql, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", paymentCheck.TxnID)
                    ' COUNT(*) comes back as a boxed integer, which is why recordExist is an
                    ' Object and is compared late-bound below.
                    recordExist = commandMySQL.ExecuteScalar()
                    ' Disposed at once because commandMySQL is reassigned for the write that
                    ' follows.
                    commandMySQL.Dispose()
                End If

                ' Comparing an Object with 0 is resolved at run time. For example, a count of 1
                ' takes the UPDATE branch and 0 takes the INSERT branch.
                If recordExist > 0 Then
                    ' Each field after TimeCreated appends ",name=@name" to this prefix. When
                    ' TimeCreated is empty, the text therefore reads "Set ,..." until the Replace
                    ' after the WHERE clause repairs it.
                    sqlstmt = "UPDATE billpaymentcheck Set "
                    '##################################################################################################################################################
                    'UPDATE STATEMENT
                    '##################################################################################################################################################
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        ' The command is brand new, so Clear finds nothing. Parameters and SET
                        ' entries are added in pairs so that every placeholder in the text has a
                        ' bound value.
                        .Parameters.Clear()
                        'TimeCreated
                        If paymentCheck.TimeCreated <> "" Then
                            ' Convert.ToDateTime is given no format provider here, so the text is
                            ' parsed with the current culture. Text it cannot parse throws and
                            ' fails the whole row before anything is written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(paymentCheck.TimeCreated))
                            sqlstmt = sqlstmt + "TimeCreated=@TimeCreated"
                        End If
                        'TimeModified
                        If paymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(paymentCheck.TimeModified))
                            sqlstmt = sqlstmt + ",TimeModified=@TimeModified"
                        End If
                        'EditSequence
                        If paymentCheck.EditSequence <> "" Then
                            ' EditSequence is stored as text with no conversion.
                            .Parameters.AddWithValue("@EditSequence", paymentCheck.EditSequence)
                            sqlstmt = sqlstmt + ",EditSequence=@EditSequence"
                        End If
                        'TxnNo
                        If paymentCheck.TxnNumber <> "" Then
                            ' Integer.Parse throws on text that is not a whole number or lies
                            ' outside the Int32 range, for example "12.0" or "3000000000", and the
                            ' row then fails.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(paymentCheck.TxnNumber))
                            sqlstmt = sqlstmt + ",TxnNumber=@TxnNumber"
                        End If
                        'PayeeEntityRef_ListID
                        If paymentCheck.PayeeEntityRef_ListID <> "" Then
                            ' Reference fields come in ListID/FullName pairs, but each half is
                            ' tested on its own. One half can therefore be updated while the other
                            ' keeps its stored value.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", paymentCheck.PayeeEntityRef_ListID)
                            sqlstmt = sqlstmt + ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If
                        'PayeeEntityRef_FullName
                        If paymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", paymentCheck.PayeeEntityRef_FullName)
                            sqlstmt = sqlstmt + ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If
                        'APAccountRef_ListID
                        If paymentCheck.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", paymentCheck.APAccountRef_ListID)
                            sqlstmt = sqlstmt + ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If
                        'APAccountRef_FullName
                        If paymentCheck.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", paymentCheck.APAccountRef_FullName)
                            sqlstmt = sqlstmt + ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If
                        'TxnDate
                        If paymentCheck.TxnDate <> "" Then
                            ' TxnDate follows the same current-culture parsing as TimeCreated and
                            ' TimeModified.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(paymentCheck.TxnDate))
                            sqlstmt = sqlstmt + ",TxnDate=@TxnDate"
                        End If
                        'BankAccountRef_ListID
                        If paymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", paymentCheck.BankAccountRef_ListID)
                            sqlstmt = sqlstmt + ",BankAccountRef_ListID=@BankAccountRef_ListID"
                        End If
                        'BankAccountRef_FullName
                        If paymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", paymentCheck.BankAccountRef_FullName)
                            sqlstmt = sqlstmt + ",BankAccountRef_FullName=@BankAccountRef_FullName"
                        End If
                        'Amount
                        If paymentCheck.Amount <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so a dot is always the
                            ' decimal separator; text it cannot parse fails the row.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(paymentCheck.Amount, Globalization.CultureInfo.InvariantCulture))
                            sqlstmt = sqlstmt + ",Amount=@Amount"
                        End If
                        'CurrencyRef_ListID
                        If paymentCheck.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", paymentCheck.CurrencyRef_ListID)
                            sqlstmt = sqlstmt + ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        'CurrencyRef_FullName
                        If paymentCheck.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", paymentCheck.CurrencyRef_FullName)
                            sqlstmt = sqlstmt + ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        'ExchangeRate
                        If paymentCheck.ExchangeRate <> "" Then
                            ' Parsing uses the invariant culture here too, where a comma counts as
                            ' a thousands separator. So "1.25" binds as 1.25, but "1,25" binds as
                            ' 125.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(paymentCheck.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlstmt = sqlstmt + ",ExchangeRate=@ExchangeRate"
                        End If
                        'AmountInHomeCurrency
                        If paymentCheck.AmountInHomeCurrency <> "" Then
                            ' AmountInHomeCurrency is parsed on its own; the code does not compare
                            ' it with Amount or ExchangeRate.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(paymentCheck.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlstmt = sqlstmt + ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        'RefNumber
                        If paymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", paymentCheck.RefNumber)
                            sqlstmt = sqlstmt + ",RefNumber=@RefNumber"
                        End If
                        'Memo
                        If paymentCheck.Memo <> "" Then
                            ' Memo and the address lines are bound as parameters, so quotes or
                            ' commas in the text are passed as data and are not read as SQL.
                            .Parameters.AddWithValue("@Memo", paymentCheck.Memo)
                            sqlstmt = sqlstmt + ",Memo=@Memo"
                        End If
                        'Address_Addr1
                        If paymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", paymentCheck.Address_Addr1)
                            sqlstmt = sqlstmt + ",Address_Addr1=@Address_Addr1"
                        End If
                        'Address_Addr2
                        If paymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", paymentCheck.Address_Addr2)
                            sqlstmt = sqlstmt + ",Address_Addr2=@Address_Addr2"
                        End If
                        'Address_Addr3
                        If paymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", paymentCheck.Address_Addr3)
                            sqlstmt = sqlstmt + ",Address_Addr3=@Address_Addr3"
                        End If
                        'Address_Addr4
                        If paymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", paymentCheck.Address_Addr4)
                            sqlstmt = sqlstmt + ",Address_Addr4=@Address_Addr4"
                        End If
                        'Address_Addr5
                        If paymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", paymentCheck.Address_Addr5)
                            sqlstmt = sqlstmt + ",Address_Addr5=@Address_Addr5"
                        End If
                        'Address_City
                        If paymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", paymentCheck.Address_City)
                            sqlstmt = sqlstmt + ",Address_City=@Address_City"
                        End If
                        'Address_State
                        If paymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", paymentCheck.Address_State)
                            sqlstmt = sqlstmt + ",Address_State=@Address_State"
                        End If
                        'Address_PostalCode
                        If paymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", paymentCheck.Address_PostalCode)
                            sqlstmt = sqlstmt + ",Address_PostalCode=@Address_PostalCode"
                        End If
                        'Address_Country
                        If paymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", paymentCheck.Address_Country)
                            sqlstmt = sqlstmt + ",Address_Country=@Address_Country"
                        End If
                        'Address_Note
                        If paymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", paymentCheck.Address_Note)
                            sqlstmt = sqlstmt + ",Address_Note=@Address_Note"
                        End If
                        'IsToBePrinted
                        If paymentCheck.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False" in any
                            ' letter case, ignoring surrounding spaces. Text such as "1" or "Y"
                            ' throws and fails the row.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(paymentCheck.IsToBePrinted))
                            sqlstmt = sqlstmt + ",IsToBePrinted=@IsToBePrinted"
                        End If
                        'ExternalGUID
                        If paymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", paymentCheck.ExternalGUID)
                            sqlstmt = sqlstmt + ",ExternalGUID=@ExternalGUID"
                        End If
                        'LSData
                        Dim oLSdata As String = ""
                        .Parameters.AddWithValue("@LSData", oLSdata)
                        sqlstmt = sqlstmt + ",LSData=@LSData"
                        '##################################################################################################################################################
                        'USER DEFINED FIELD
                        '##################################################################################################################################################
                        If paymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", paymentCheck.UserData)
                            sqlstmt = sqlstmt + ",UserData=@UserData"
                        End If
                        '##################################################################################################################################################
                        'UPDATE WHERE
                        '##################################################################################################################################################
                        .Parameters.AddWithValue("@TxnID", If(paymentCheck.TxnID, ""))
                        sqlstmt = sqlstmt + " WHERE TxnID=@TxnID"
                        ' Example: with TimeCreated empty and TimeModified set, the text is
                        ' "UPDATE billpaymentcheck Set ,TimeModified=@TimeModified,..." and
                        ' Replace turns it into "Set TimeModified=...". Column names follow the
                        ' other commas, so no other spot can contain "Set ,".
                        sqlstmt = sqlstmt.Replace("Set ,", "Set ")

                        ' Connection, type and text are assigned only after all parameters exist,
                        ' so the command is complete before it runs.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' ExecuteNonQuery throws on SQL or server errors. Control then goes to the
                    ' Catch block, and gRowsUpdated is not raised.
                    commandMySQL.ExecuteNonQuery()

                    ' Counts one per statement run, not per affected row.
                    gRowsUpdated += 1
                Else
                    ' Reset here because both strings are reused across rows and by the child
                    ' pass.
                    sqlValue = ""
                    sqlValue2 = ""
                    '##################################################################################################################################################
                    'INSERT STATEMENT
                    '##################################################################################################################################################
                    sqlstmt = "INSERT INTO billpaymentcheck ( "

                    ' A fresh command for each INSERT, so only this row's parameters are attached.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()
                        'TxnID
                        If paymentCheck.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", paymentCheck.TxnID)
                            sqlValue = sqlValue + "TxnID"
                            sqlValue2 = sqlValue2 + "@TxnID"
                        End If
                        'TimeCreated
                        If paymentCheck.TimeCreated <> "" Then
                            ' Conversions match the UPDATE: current-culture dates, Int32 numbers,
                            ' invariant decimals and True/False flags. Any failure throws before
                            ' the statement runs, so nothing is inserted for that row.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(paymentCheck.TimeCreated))
                            sqlValue = sqlValue + ",TimeCreated"
                            sqlValue2 = sqlValue2 + ",@TimeCreated"
                        End If
                        'TimeModified
                        If paymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(paymentCheck.TimeModified))
                            sqlValue = sqlValue + ",TimeModified"
                            sqlValue2 = sqlValue2 + ",@TimeModified"
                        End If
                        'EditSequence
                        If paymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", paymentCheck.EditSequence)
                            sqlValue = sqlValue + ",EditSequence"
                            sqlValue2 = sqlValue2 + ",@EditSequence"
                        End If
                        'TxnNumber
                        If paymentCheck.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(paymentCheck.TxnNumber))
                            sqlValue = sqlValue + ",TxnNumber"
                            sqlValue2 = sqlValue2 + ",@TxnNumber"
                        End If
                        'PayeeEntityRef_ListID
                        If paymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", paymentCheck.PayeeEntityRef_ListID)
                            sqlValue = sqlValue + ",PayeeEntityRef_ListID"
                            sqlValue2 = sqlValue2 + ",@PayeeEntityRef_ListID"
                        End If
                        'PayeeEntityRef_FullName
                        If paymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", paymentCheck.PayeeEntityRef_FullName)
                            sqlValue = sqlValue + ",PayeeEntityRef_FullName"
                            sqlValue2 = sqlValue2 + ",@PayeeEntityRef_FullName"
                        End If
                        'APAccountRef_ListID
                        If paymentCheck.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", paymentCheck.APAccountRef_ListID)
                            sqlValue = sqlValue + ",APAccountRef_ListID"
                            sqlValue2 = sqlValue2 + ",@APAccountRef_ListID"
                        End If
                        'APAccountRef_FullName
                        If paymentCheck.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", paymentCheck.APAccountRef_FullName)
                            sqlValue = sqlValue + ",APAccountRef_FullName"
                            sqlValue2 = sqlValue2 + ",@APAccountRef_FullName"
                        End If
                        'TxnDate
                        If paymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(paymentCheck.TxnDate))
                            sqlValue = sqlValue + ",TxnDate"
                            sqlValue2 = sqlValue2 + ",@TxnDate"
                        End If
                        'BankAccountRef_ListID
                        If paymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", paymentCheck.BankAccountRef_ListID)
                            sqlValue = sqlValue + ",BankAccountRef_ListID"
                            sqlValue2 = sqlValue2 + ",@BankAccountRef_ListID"
                        End If
                        'BankAccountRef_FullName
                        If paymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", paymentCheck.BankAccountRef_FullName)
                            sqlValue = sqlValue + ",BankAccountRef_FullName"
                            sqlValue2 = sqlValue2 + ",@BankAccountRef_FullName"
                        End If
                        'Amount
                        If paymentCheck.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(paymentCheck.Amount, Globalization.CultureInfo.InvariantCulture))
                            sqlValue = sqlValue + ",Amount"
                            sqlValue2 = sqlValue2 + ",@Amount"
                        End If
                        'CurrencyRef_ListID
                        If paymentCheck.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", paymentCheck.CurrencyRef_ListID)
                            sqlValue = sqlValue + ",CurrencyRef_ListID"
                            sqlValue2 = sqlValue2 + ",@CurrencyRef_ListID"
                        End If
                        'CurrencyRef_FullName
                        If paymentCheck.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", paymentCheck.CurrencyRef_FullName)
                            sqlValue = sqlValue + ",CurrencyRef_FullName"
                            sqlValue2 = sqlValue2 + ",@CurrencyRef_FullName"
                        End If
                        'ExchangeRate
                        If paymentCheck.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(paymentCheck.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlValue = sqlValue + ",ExchangeRate"
                            sqlValue2 = sqlValue2 + ",@ExchangeRate"
                        End If
                        'AmountInHomeCurrency
                        If paymentCheck.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(paymentCheck.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlValue = sqlValue + ",AmountInHomeCurrency"
                            sqlValue2 = sqlValue2 + ",@AmountInHomeCurrency"
                        End If
                        'RefNumber
                        If paymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", paymentCheck.RefNumber)
                            sqlValue = sqlValue + ",RefNumber"
                            sqlValue2 = sqlValue2 + ",@RefNumber"
                        End If
                        'Memo
                        If paymentCheck.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", paymentCheck.Memo)
                            sqlValue = sqlValue + ",Memo"
                            sqlValue2 = sqlValue2 + ",@Memo"
                        End If
                        'Address_Addr1
                        If paymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", paymentCheck.Address_Addr1)
                            sqlValue = sqlValue + ",Address_Addr1"
                            sqlValue2 = sqlValue2 + ",@Address_Addr1"
                        End If
                        'Address_Addr2
                        If paymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", paymentCheck.Address_Addr2)
                            sqlValue = sqlValue + ",Address_Addr2"
                            sqlValue2 = sqlValue2 + ",@Address_Addr2"
                        End If
                        'Address_Addr3
                        If paymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", paymentCheck.Address_Addr3)
                            sqlValue = sqlValue + ",Address_Addr3"
                            sqlValue2 = sqlValue2 + ",@Address_Addr3"
                        End If
                        'Address_Addr4
                        If paymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", paymentCheck.Address_Addr4)
                            sqlValue = sqlValue + ",Address_Addr4"
                            sqlValue2 = sqlValue2 + ",@Address_Addr4"
                        End If
                        'Address_Addr5
                        If paymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", paymentCheck.Address_Addr5)
                            sqlValue = sqlValue + ",Address_Addr5"
                            sqlValue2 = sqlValue2 + ",@Address_Addr5"
                        End If
                        'Address_City
                        If paymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", paymentCheck.Address_City)
                            sqlValue = sqlValue + ",Address_City"
                            sqlValue2 = sqlValue2 + ",@Address_City"
                        End If
                        'Address_State
                        If paymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", paymentCheck.Address_State)
                            sqlValue = sqlValue + ",Address_State"
                            sqlValue2 = sqlValue2 + ",@Address_State"
                        End If
                        'Address_PostalCode
                        If paymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", paymentCheck.Address_PostalCode)
                            sqlValue = sqlValue + ",Address_PostalCode"
                            sqlValue2 = sqlValue2 + ",@Address_PostalCode"
                        End If
                        'Address_Country
                        If paymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", paymentCheck.Address_Country)
                            sqlValue = sqlValue + ",Address_Country"
                            sqlValue2 = sqlValue2 + ",@Address_Country"
                        End If
                        'Address_Note
                        If paymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", paymentCheck.Address_Note)
                            sqlValue = sqlValue + ",Address_Note"
                            sqlValue2 = sqlValue2 + ",@Address_Note"
                        End If
                        'IsToBePrinted
                        If paymentCheck.IsToBePrinted <> "" Then
                            ' Same True/False rule as in the UPDATE; any other text fails the row.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(paymentCheck.IsToBePrinted))
                            sqlValue = sqlValue + ",IsToBePrinted"
                            sqlValue2 = sqlValue2 + ",@IsToBePrinted"
                        End If
                        'ExternalGUID
                        If paymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", paymentCheck.ExternalGUID)
                            sqlValue = sqlValue + ",ExternalGUID"
                            sqlValue2 = sqlValue2 + ",@ExternalGUID"
                        End If
                        '##################################################################################################################################################
                        'USER DEFINED FIELD
                        '##################################################################################################################################################
                        If paymentCheck.UserData <> "" Then
                            ' UserData is included only when non-empty, so a new row without it
                            ' gets the table's default for that column.
                            .Parameters.AddWithValue("@UserData", paymentCheck.UserData)
                            sqlValue = sqlValue + ",UserData"
                            sqlValue2 = sqlValue2 + ",@UserData"
                        End If
                        '##################################################################################################################################################
                        'INSERT VALUES STATEMENT
                        '##################################################################################################################################################
                        sqlstmt = sqlstmt & sqlValue & " ) VALUES ( " & sqlValue2 & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' A duplicate key or any other server error throws here. The row is then
                    ' logged, and gRowsAdded stays unchanged.
                    commandMySQL.ExecuteNonQuery()

                    ' Together with gRowsUpdated, this counts only parent statements that ran
                    ' without an exception.
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' Disposes the failed command; commandMySQL is assigned again before its next use.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The logged SQL shows only the @ placeholder names, not the parameter values, so
                ' the TxnID is what identifies the failing row.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & paymentCheck.TxnID & ". " & sqlstmt & " " & ex.Message, gMyName, False)


                ' Records the failure under TableNameQB with the parent's TxnID, after which the
                ' loop moves on to the next parent.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, paymentCheck.TxnID, Nothing)
            End Try
        Next

        ' Second pass over the same list, started only after every parent has been tried. A parent
        ' whose own write failed still has its child rows processed.
        For Each paymentCheck In _billPaymentCheckList
            '##################################################################################################################################################
            'SUB TABLES
            '##################################################################################################################################################

            'AppliedToTxnRet
            If gSupportSubTablesPopulate = True Then
                ' An empty child list skips the inserts but still runs the delete, so child rows
                ' already stored for that payment are removed.
                If paymentCheck.appliedToTxnRetList.Count > 0 Then
                    ' Cancellation is checked only for parents that have children; a parent with
                    ' an empty list goes straight to the delete call without this check.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Runs before this parent's inserts and outside the per-child Try, so an
                    ' exception thrown here is not caught in this method and ends it.
                    DeleteChildRecordFromDB("appliedtotxnret", paymentCheck.TxnID)

                    'Status
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")

                    ' Progress restarts for each parent and counts against that parent's own child
                    ' total, for example 1 of 3, 2 of 3, 3 of 3.
                    Dim oRecordCount As Long = 0
                    Dim ototalRecord As Long = paymentCheck.appliedToTxnRetList.Count
                    ' Each child has its own Try, so one bad child is logged and the rest of that
                    ' parent's children are still inserted.
                    For Each appliedTxn In paymentCheck.appliedToTxnRetList
                        Try
                            ''Record
                            oRecordCount = oRecordCount + 1
                            RaiseEvent RecordEvent(oRecordCount, ototalRecord)

                            sqlValue = ""
                            sqlValue2 = ""
                            ' Builds the same paired column and placeholder lists as the parent
                            ' INSERT: TxnID has no leading comma, and each later column adds one.
                            sqlstmt = "INSERT INTO appliedtotxnret ( "

                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()
                                'TxnID
                                If appliedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", appliedTxn.TxnID)
                                    sqlValue = sqlValue + "TxnID"
                                    sqlValue2 = sqlValue2 + "@TxnID"
                                End If
                                'TxnType
                                If appliedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", appliedTxn.TxnType)
                                    sqlValue = sqlValue + ",TxnType"
                                    sqlValue2 = sqlValue2 + ",@TxnType"
                                End If
                                'TxnDate
                                If appliedTxn.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(appliedTxn.TxnDate))
                                    sqlValue = sqlValue + ",TxnDate"
                                    sqlValue2 = sqlValue2 + ",@TxnDate"
                                End If
                                'RefNumber
                                If appliedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", appliedTxn.RefNumber)
                                    sqlValue = sqlValue + ",RefNumber"
                                    sqlValue2 = sqlValue2 + ",@RefNumber"
                                End If
                                'BalanceRemaining
                                If appliedTxn.BalanceRemaining <> "" Then
                                    ' Balance and credit amounts use invariant parsing, so
                                    ' "100.50" binds as 100.5 and unparseable text fails the child
                                    ' row.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(appliedTxn.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    sqlValue = sqlValue + ",BalanceRemaining"
                                    sqlValue2 = sqlValue2 + ",@BalanceRemaining"
                                End If
                                'CreditRemaining
                                If appliedTxn.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(appliedTxn.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    sqlValue = sqlValue + ",CreditRemaining"
                                    sqlValue2 = sqlValue2 + ",@CreditRemaining"
                                End If
                                'CreditRemainingInHomeCurrency
                                If appliedTxn.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(appliedTxn.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    sqlValue = sqlValue + ",CreditRemainingInHomeCurrency"
                                    sqlValue2 = sqlValue2 + ",@CreditRemainingInHomeCurrency"
                                End If
                                'RefundAmountInHomeCurrency
                                If appliedTxn.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(appliedTxn.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    sqlValue = sqlValue + ",RefundAmountInHomeCurrency"
                                    sqlValue2 = sqlValue2 + ",@RefundAmountInHomeCurrency"
                                End If
                                'Amount
                                If appliedTxn.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(appliedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlValue = sqlValue + ",Amount"
                                    sqlValue2 = sqlValue2 + ",@Amount"
                                End If
                                'DiscountAmount
                                If appliedTxn.DiscountAmount <> "" Then
                                    ' DiscountAmount is parsed with the same invariant rules as
                                    ' the other amounts.
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(appliedTxn.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlValue = sqlValue + ",DiscountAmount"
                                    sqlValue2 = sqlValue2 + ",@DiscountAmount"
                                End If
                                'DiscountAccountRef_ListID
                                If appliedTxn.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", appliedTxn.DiscountAccountRef_ListID)
                                    sqlValue = sqlValue + ",DiscountAccountRef_ListID"
                                    sqlValue2 = sqlValue2 + ",@DiscountAccountRef_ListID"
                                End If
                                'DiscountAccountRef_FullName
                                If appliedTxn.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", appliedTxn.DiscountAccountRef_FullName)
                                    sqlValue = sqlValue + ",DiscountAccountRef_FullName"
                                    sqlValue2 = sqlValue2 + ",@DiscountAccountRef_FullName"
                                End If
                                'DiscountClassRef_ListID
                                If appliedTxn.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", appliedTxn.DiscountClassRef_ListID)
                                    sqlValue = sqlValue + ",DiscountClassRef_ListID"
                                    sqlValue2 = sqlValue2 + ",@DiscountClassRef_ListID"
                                End If
                                'DiscountClassRef_FullName
                                If appliedTxn.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", appliedTxn.DiscountClassRef_FullName)
                                    sqlValue = sqlValue + ",DiscountClassRef_FullName"
                                    sqlValue2 = sqlValue2 + ",@DiscountClassRef_FullName"
                                End If
                                'PARENT_IDKEY
                                If appliedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", appliedTxn.PARENT_IDKEY)
                                    sqlValue = sqlValue + ",PARENT_IDKEY"
                                    sqlValue2 = sqlValue2 + ",@PARENT_IDKEY"
                                End If
                                'SeqNum
                                If CStr(appliedTxn.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(appliedTxn.SeqNum))
                                    sqlValue = sqlValue + ",SeqNum"
                                    sqlValue2 = sqlValue2 + ",@SeqNum"
                                End If
                                '##################################################################################################################################################
                                'INSERT VALUES STATEMENT
                                '##################################################################################################################################################
                                sqlstmt = sqlstmt & sqlValue & " ) VALUES ( " & sqlValue2 & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlstmt
                            End With
                            ' No row counter is raised for children; only RecordEvent tracks them.
                            commandMySQL.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' The log entry names the child's TxnID, not the parent's, together
                            ' with the placeholder-only SQL text and the exception message.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & appliedTxn.TxnID & ". " & sqlstmt & " " & ex.Message, gMyName, False)


                            ' Errors here are filed under the fixed table name AppliedToTxnRet
                            ' rather than TableNameQB, after which the next child is tried.
                            NewError("AppliedToTxnRet", "Populating MySQL server db", ex.Message, appliedTxn.TxnID, Nothing)
                        End Try
                    Next
                Else
                    ' This path makes no cancellation check and runs even when the parent's own
                    ' write failed in the first pass.
                    DeleteChildRecordFromDB("appliedtotxnret", paymentCheck.TxnID)
                End If
            End If
        Next
    End Sub

End Class
