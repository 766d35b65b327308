' Copies a batch of bill payment check records into SQL Server in two passes. The first pass
' writes each parent record to billpaymentcheck, choosing a parameterized UPDATE or INSERT by
' counting rows that share its TxnID. Each statement is built only from fields whose text is
' non-empty. The second pass runs after every parent has been tried: for each parent it calls
' DeleteChildRecordFromDB for the parent's TxnID and then inserts each appliedtotxnret child. Both
' passes share class-level state: the commandSQL field on the already-open oConnSQL connection,
' the cancel flag and the running counters. They report progress through StatusEvent, RecordEvent
' and CancelEvent, and log a failing row through glog and NewError before moving on to the next
' row.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Data.OleDb

Partial Public Class BillPaymentChecks

#Region "Constants"
#End Region

#Region "Events"

#End Region

#Region "Sql Server Synchronization"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Generates Sql Server strings from the record collection
    ''' </summary>
    ''' -----------------------------------------------------------------------------

    Private Sub SQLServerPopulate(_billPaymentCheckList As List(Of BillPaymentCheck))

        ' Loop through all records.
        Dim sqlStr As String = ""
        ' insertSQL is shared by both passes and read by every Catch block, which logs whatever
        ' statement text it holds when an exception is thrown.
        Dim insertSQL As String = ""
        ' insertStr1 collects column names and insertStr2 the matching placeholders. Each field
        ' appends to both in the same step, so the nth column always pairs with the nth
        ' placeholder when they are joined into an INSERT.
        Dim insertStr1 As String = ""
        Dim insertStr2 As String = ""
        ' Declared once before the loop, as Object because ExecuteScalar returns Object. It is
        ' reassigned only when the existence check runs, so a skipped check leaves its earlier
        ' value in place. If the check never runs it stays 0, and every record takes the INSERT
        ' branch.
        Dim recordFound As Object = 0

        ' Each parent record has its own Try, so a conversion or SQL failure on one record is
        ' logged and the loop carries on with the next record.
        For Each _billPaymentCheck As BillPaymentCheck In _billPaymentCheckList
            Try
                RaiseEvent StatusEvent("Sending to database: " & "BillPaymentCheck")
                ' gRecordSent is a running count kept outside this method. RecordEvent passes it
                ' with gtotalRecord, e.g. 3 and 50 for the third of fifty records. It is
                ' incremented before the cancel check, so a record reached at the moment of cancel
                ' is counted as sent although it is never written.
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                '------------------------------------------------------
                ' Check for cancel event here.
                If (gCancel = True) Then
                    ' Exit Sub leaves before the second pass as well. After a cancel, no child
                    ' rows are written, even for parents already saved in this call.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' -----------------------------------------------------
                ' Checks whether this record already exists, when UserData field is supported, no data is appended or a refresh is writing.
                If (gSupportUserDataField = True Or gAppendData = "" Or mRefreshing) Then
                    ' COUNT(*) returns 0 or more, and any value above zero selects the UPDATE
                    ' branch. The lookup runs only when UserData is supported, gAppendData is
                    ' empty or a refresh is in progress. Otherwise the branch depends on the value
                    ' recordFound already holds.
                    sqlStr = "SELECT COUNT(*) FROM billpaymentcheck WHERE TxnID = @TxnID"
                    ' commandSQL is a field reused for every statement in this method. It is bound
                    ' to oConnSQL, which must already be open because nothing here opens it.
                    commandSQL = New SqlCommand(sqlStr, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", _billPaymentCheck.TxnID)
                    ' ExecuteScalar returns the count boxed in an Object. The following
                    ' "recordFound > 0" test relies on Visual Basic late binding to compare it as
                    ' a number.
                    recordFound = commandSQL.ExecuteScalar()
                    ' Disposed here because the field is immediately replaced by a new command for
                    ' the UPDATE or the INSERT.
                    commandSQL.Dispose()
                End If

                ' -------------------------------------------------------------------------
                ' If the record exists do an update
                If (recordFound > 0) Then
                    ' The SET list gets only fields with non-empty text, so a blank field leaves
                    ' the stored column as it was instead of clearing it. The WHERE clause is
                    ' appended last, after all SET entries.
                    insertSQL = "UPDATE billpaymentcheck Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is the only entry appended without a leading comma. When it
                        ' is empty, the next field starts the list with a comma, e.g. "Set
                        ' ,TimeModified=@TimeModified". The Replace just before execution turns
                        ' that into "Set TimeModified=@TimeModified".
                        If (_billPaymentCheck.TimeCreated <> "") Then
                            ' Convert.ToDateTime parses with the current culture, unlike the
                            ' decimal fields below. Text it cannot read throws FormatException,
                            ' and the Catch logs it before any statement for this record has run,
                            ' so the row is left untouched.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_billPaymentCheck.TimeCreated))
                            insertSQL = insertSQL & "TimeCreated=@TimeCreated"
                        End If

                        If (_billPaymentCheck.TimeModified <> "") Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_billPaymentCheck.TimeModified))
                            insertSQL = insertSQL & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is stored as text exactly as received, with no conversion.
                        If (_billPaymentCheck.EditSequence <> "") Then
                            .Parameters.AddWithValue("@EditSequence", _billPaymentCheck.EditSequence)
                            insertSQL = insertSQL & ",EditSequence=@EditSequence"
                        End If

                        If (_billPaymentCheck.TxnNumber <> "") Then
                            ' Integer.Parse accepts only whole numbers within Int32 range. Text
                            ' such as "12.5" or "3000000000" throws, and the whole record is
                            ' skipped by the Catch because nothing has been executed for it yet.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_billPaymentCheck.TxnNumber))
                            insertSQL = insertSQL & ",TxnNumber=@TxnNumber"
                        End If

                        ' Each ListID and FullName pair is handled as two separate fields. A
                        ' record that carries only one of the two updates only that column.
                        If (_billPaymentCheck.PayeeEntityRef_ListID <> "") Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", _billPaymentCheck.PayeeEntityRef_ListID)
                            insertSQL = insertSQL & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If

                        If (_billPaymentCheck.PayeeEntityRef_FullName <> "") Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", _billPaymentCheck.PayeeEntityRef_FullName)
                            insertSQL = insertSQL & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If

                        If (_billPaymentCheck.APAccountRef_ListID <> "") Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", _billPaymentCheck.APAccountRef_ListID)
                            insertSQL = insertSQL & ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If

                        If (_billPaymentCheck.APAccountRef_FullName <> "") Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", _billPaymentCheck.APAccountRef_FullName)
                            insertSQL = insertSQL & ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If

                        ' TxnDate goes through the same current-culture date parsing as
                        ' TimeCreated.
                        If (_billPaymentCheck.TxnDate <> "") Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_billPaymentCheck.TxnDate))
                            insertSQL = insertSQL & ",TxnDate=@TxnDate"
                        End If

                        If (_billPaymentCheck.BankAccountRef_ListID <> "") Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", _billPaymentCheck.BankAccountRef_ListID)
                            insertSQL = insertSQL & ",BankAccountRef_ListID=@BankAccountRef_ListID"
                        End If

                        If (_billPaymentCheck.BankAccountRef_FullName <> "") Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", _billPaymentCheck.BankAccountRef_FullName)
                            insertSQL = insertSQL & ",BankAccountRef_FullName=@BankAccountRef_FullName"
                        End If

                        If (_billPaymentCheck.Amount <> "") Then
                            ' Convert.ToDecimal takes its decimal and group separators from the
                            ' invariant culture, so the same text reads the same on machines
                            ' with different regional settings.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_billPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture))
                            insertSQL = insertSQL & ",Amount=@Amount"
                        End If

                        If (_billPaymentCheck.CurrencyRef_ListID <> "") Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _billPaymentCheck.CurrencyRef_ListID)
                            insertSQL = insertSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If (_billPaymentCheck.CurrencyRef_FullName <> "") Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _billPaymentCheck.CurrencyRef_FullName)
                            insertSQL = insertSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If (_billPaymentCheck.ExchangeRate <> "") Then
                            ' Under the invariant culture the period is the decimal separator and
                            ' the comma a group separator. So "1.25" becomes 1.25, while "1,25"
                            ' becomes 125.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_billPaymentCheck.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            insertSQL = insertSQL & ",ExchangeRate=@ExchangeRate"
                        End If

                        If (_billPaymentCheck.AmountInHomeCurrency <> "") Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_billPaymentCheck.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            insertSQL = insertSQL & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        If (_billPaymentCheck.RefNumber <> "") Then
                            .Parameters.AddWithValue("@RefNumber", _billPaymentCheck.RefNumber)
                            insertSQL = insertSQL & ",RefNumber=@RefNumber"
                        End If

                        If (_billPaymentCheck.Memo <> "") Then
                            ' The parameter name @FooMemo differs from the column name. Only the
                            ' placeholder in the SQL text and the name given to AddWithValue have
                            ' to agree.
                            .Parameters.AddWithValue("@FooMemo", _billPaymentCheck.Memo)
                            ' Square brackets are SQL Server's identifier quoting; the column name
                            ' inside them is still Memo.
                            insertSQL = insertSQL & ",[Memo]=@FooMemo"
                        End If

                        If (_billPaymentCheck.Address_Addr1 <> "") Then
                            .Parameters.AddWithValue("@Address_Addr1", _billPaymentCheck.Address_Addr1)
                            insertSQL = insertSQL & ",Address_Addr1=@Address_Addr1"
                        End If

                        If (_billPaymentCheck.Address_Addr2 <> "") Then
                            .Parameters.AddWithValue("@Address_Addr2", _billPaymentCheck.Address_Addr2)
                            insertSQL = insertSQL & ",Address_Addr2=@Address_Addr2"
                        End If

                        If (_billPaymentCheck.Address_Addr3 <> "") Then
                            .Parameters.AddWithValue("@Address_Addr3", _billPaymentCheck.Address_Addr3)
                            insertSQL = insertSQL & ",Address_Addr3=@Address_Addr3"
                        End If

                        If (_billPaymentCheck.Address_Addr4 <> "") Then
                            .Parameters.AddWithValue("@Address_Addr4", _billPaymentCheck.Address_Addr4)
                            insertSQL = insertSQL & ",Address_Addr4=@Address_Addr4"
                        End If

                        If (_billPaymentCheck.Address_Addr5 <> "") Then
                            .Parameters.AddWithValue("@Address_Addr5", _billPaymentCheck.Address_Addr5)
                            insertSQL = insertSQL & ",Address_Addr5=@Address_Addr5"
                        End If

                        If (_billPaymentCheck.Address_City <> "") Then
                            .Parameters.AddWithValue("@Address_City", _billPaymentCheck.Address_City)
                            insertSQL = insertSQL & ",Address_City=@Address_City"
                        End If

                        If (_billPaymentCheck.Address_State <> "") Then
                            .Parameters.AddWithValue("@Address_State", _billPaymentCheck.Address_State)
                            insertSQL = insertSQL & ",Address_State=@Address_State"
                        End If

                        If (_billPaymentCheck.Address_PostalCode <> "") Then
                            .Parameters.AddWithValue("@Address_PostalCode", _billPaymentCheck.Address_PostalCode)
                            insertSQL = insertSQL & ",Address_PostalCode=@Address_PostalCode"
                        End If

                        If (_billPaymentCheck.Address_Country <> "") Then
                            .Parameters.AddWithValue("@Address_Country", _billPaymentCheck.Address_Country)
                            insertSQL = insertSQL & ",Address_Country=@Address_Country"
                        End If

                        If (_billPaymentCheck.Address_Note <> "") Then
                            .Parameters.AddWithValue("@Address_Note", _billPaymentCheck.Address_Note)
                            insertSQL = insertSQL & ",Address_Note=@Address_Note"
                        End If

                        If (_billPaymentCheck.IsToBePrinted <> "") Then
                            ' Convert.ToBoolean on a string accepts "true" or "false" in any
                            ' letter case. Other text such as "1" or "yes" throws, and the record
                            ' is skipped.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_billPaymentCheck.IsToBePrinted))
                            insertSQL = insertSQL & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If (_billPaymentCheck.ExternalGUID <> "") Then
                            .Parameters.AddWithValue("@ExternalGUID", _billPaymentCheck.ExternalGUID)
                            insertSQL = insertSQL & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' On an update, LSData is always set to an empty string, whatever other
                        ' fields changed. Because this entry is unconditional, the SET list is
                        ' never empty.
                        .Parameters.AddWithValue("@LSData", "")
                        insertSQL = insertSQL & ",LSData=@LSData"

                        ' UserData is set only when the record carries a value, so an existing
                        ' value in the column is kept when the incoming text is empty.
                        If (_billPaymentCheck.UserData <> "") Then
                            .Parameters.AddWithValue("@UserData", _billPaymentCheck.UserData)
                            insertSQL = insertSQL & ",UserData=@UserData"
                        End If

                        ' If(x, "") substitutes an empty string when TxnID is Nothing, so the
                        ' parameter never holds Nothing. The row updated is the one the existence
                        ' check matched by the same TxnID.
                        .Parameters.AddWithValue("@TxnID", If(_billPaymentCheck.TxnID, ""))
                        insertSQL = insertSQL & " WHERE TxnID=@TxnID"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' Replace is case-sensitive and matches only the exact text "Set ,"
                        ' produced when TimeCreated was empty. Field values travel as parameters,
                        ' so record data never appears in this text and cannot be altered by the
                        ' Replace.
                        insertSQL = insertSQL.Replace("Set ,", "Set ")
                        .CommandText = insertSQL
                    End With

                    ' The return value of ExecuteNonQuery is not read.
                    commandSQL.ExecuteNonQuery()
                    ' The counter rises only after ExecuteNonQuery returns without error. It
                    ' counts executed statements, not rows changed.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1

                Else
                    '------------------------------------------------------------------
                    ' Insert record
                    insertStr1 = ""
                    ' Both lists are reset for each record; otherwise the previous record's
                    ' columns would carry into this INSERT.
                    insertStr2 = ""
                    ' Unlike the UPDATE, the INSERT writes no LSData column and applies no Replace
                    ' to the assembled text.
                    insertSQL = "INSERT INTO billpaymentcheck ( "

                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is the first column and the only one without a leading comma, so
                        ' the lists start cleanly only when it is present. With an empty TxnID the
                        ' text begins "( ,TimeCreated", which SQL Server rejects, and the Catch
                        ' logs the record as failed.
                        If (_billPaymentCheck.TxnID <> "") Then
                            .Parameters.AddWithValue("@TxnID", _billPaymentCheck.TxnID)
                            insertStr1 = insertStr1 & "TxnID"
                            insertStr2 = insertStr2 & "@TxnID"
                        End If

                        ' Fields are appended in a fixed order, and the same order is kept in both
                        ' lists.
                        If (_billPaymentCheck.TimeCreated <> "") Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_billPaymentCheck.TimeCreated))
                            insertStr1 = insertStr1 & ",TimeCreated"
                            insertStr2 = insertStr2 & ",@TimeCreated"
                        End If

                        If (_billPaymentCheck.TimeModified <> "") Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_billPaymentCheck.TimeModified))
                            insertStr1 = insertStr1 & ",TimeModified"
                            insertStr2 = insertStr2 & ",@TimeModified"
                        End If

                        If (_billPaymentCheck.EditSequence <> "") Then
                            .Parameters.AddWithValue("@EditSequence", _billPaymentCheck.EditSequence)
                            insertStr1 = insertStr1 & ",EditSequence"
                            insertStr2 = insertStr2 & ",@EditSequence"
                        End If

                        ' The same Int32 parsing rule as in the update applies: non-integer or
                        ' out-of-range text throws and skips the record.
                        If (_billPaymentCheck.TxnNumber <> "") Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_billPaymentCheck.TxnNumber))
                            insertStr1 = insertStr1 & ",TxnNumber"
                            insertStr2 = insertStr2 & ",@TxnNumber"
                        End If

                        If (_billPaymentCheck.PayeeEntityRef_ListID <> "") Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", _billPaymentCheck.PayeeEntityRef_ListID)
                            insertStr1 = insertStr1 & ",PayeeEntityRef_ListID"
                            insertStr2 = insertStr2 & ",@PayeeEntityRef_ListID"
                        End If

                        If (_billPaymentCheck.PayeeEntityRef_FullName <> "") Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", _billPaymentCheck.PayeeEntityRef_FullName)
                            insertStr1 = insertStr1 & ",PayeeEntityRef_FullName"
                            insertStr2 = insertStr2 & ",@PayeeEntityRef_FullName"
                        End If

                        If (_billPaymentCheck.APAccountRef_ListID <> "") Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", _billPaymentCheck.APAccountRef_ListID)
                            insertStr1 = insertStr1 & ",APAccountRef_ListID"
                            insertStr2 = insertStr2 & ",@APAccountRef_ListID"
                        End If

                        If (_billPaymentCheck.APAccountRef_FullName <> "") Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", _billPaymentCheck.APAccountRef_FullName)
                            insertStr1 = insertStr1 & ",APAccountRef_FullName"
                            insertStr2 = insertStr2 & ",@APAccountRef_FullName"
                        End If

                        ' TxnDate is parsed with the current culture, as in the update branch.
                        If (_billPaymentCheck.TxnDate <> "") Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_billPaymentCheck.TxnDate))
                            insertStr1 = insertStr1 & ",TxnDate"
                            insertStr2 = insertStr2 & ",@TxnDate"
                        End If

                        If (_billPaymentCheck.BankAccountRef_ListID <> "") Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", _billPaymentCheck.BankAccountRef_ListID)
                            insertStr1 = insertStr1 & ",BankAccountRef_ListID"
                            insertStr2 = insertStr2 & ",@BankAccountRef_ListID"
                        End If

                        If (_billPaymentCheck.BankAccountRef_FullName <> "") Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", _billPaymentCheck.BankAccountRef_FullName)
                            insertStr1 = insertStr1 & ",BankAccountRef_FullName"
                            insertStr2 = insertStr2 & ",@BankAccountRef_FullName"
                        End If

                        If (_billPaymentCheck.Amount <> "") Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_billPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture))
                            insertStr1 = insertStr1 & ",Amount"
                            insertStr2 = insertStr2 & ",@Amount"
                        End If

                        If (_billPaymentCheck.CurrencyRef_ListID <> "") Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _billPaymentCheck.CurrencyRef_ListID)
                            insertStr1 = insertStr1 & ",CurrencyRef_ListID"
                            insertStr2 = insertStr2 & ",@CurrencyRef_ListID"
                        End If

                        If (_billPaymentCheck.CurrencyRef_FullName <> "") Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _billPaymentCheck.CurrencyRef_FullName)
                            insertStr1 = insertStr1 & ",CurrencyRef_FullName"
                            insertStr2 = insertStr2 & ",@CurrencyRef_FullName"
                        End If

                        If (_billPaymentCheck.ExchangeRate <> "") Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_billPaymentCheck.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            insertStr1 = insertStr1 & ",ExchangeRate"
                            insertStr2 = insertStr2 & ",@ExchangeRate"
                        End If

                        If (_billPaymentCheck.AmountInHomeCurrency <> "") Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_billPaymentCheck.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            insertStr1 = insertStr1 & ",AmountInHomeCurrency"
                            insertStr2 = insertStr2 & ",@AmountInHomeCurrency"
                        End If

                        If (_billPaymentCheck.RefNumber <> "") Then
                            .Parameters.AddWithValue("@RefNumber", _billPaymentCheck.RefNumber)
                            insertStr1 = insertStr1 & ",RefNumber"
                            insertStr2 = insertStr2 & ",@RefNumber"
                        End If

                        If (_billPaymentCheck.Memo <> "") Then
                            ' The same @FooMemo placeholder and bracketed [Memo] column are used
                            ' here as in the update branch.
                            .Parameters.AddWithValue("@FooMemo", _billPaymentCheck.Memo)
                            insertStr1 = insertStr1 & ",[Memo]"
                            insertStr2 = insertStr2 & ",@FooMemo"
                        End If

                        If (_billPaymentCheck.Address_Addr1 <> "") Then
                            .Parameters.AddWithValue("@Address_Addr1", _billPaymentCheck.Address_Addr1)
                            insertStr1 = insertStr1 & ",Address_Addr1"
                            insertStr2 = insertStr2 & ",@Address_Addr1"
                        End If

                        If (_billPaymentCheck.Address_Addr2 <> "") Then
                            .Parameters.AddWithValue("@Address_Addr2", _billPaymentCheck.Address_Addr2)
                            insertStr1 = insertStr1 & ",Address_Addr2"
                            insertStr2 = insertStr2 & ",@Address_Addr2"
                        End If

                        If (_billPaymentCheck.Address_Addr3 <> "") Then
                            .Parameters.AddWithValue("@Address_Addr3", _billPaymentCheck.Address_Addr3)
                            insertStr1 = insertStr1 & ",Address_Addr3"
                            insertStr2 = insertStr2 & ",@Address_Addr3"
                        End If

                        If (_billPaymentCheck.Address_Addr4 <> "") Then
                            .Parameters.AddWithValue("@Address_Addr4", _billPaymentCheck.Address_Addr4)
                            insertStr1 = insertStr1 & ",Address_Addr4"
                            insertStr2 = insertStr2 & ",@Address_Addr4"
                        End If

                        If (_billPaymentCheck.Address_Addr5 <> "") Then
                            .Parameters.AddWithValue("@Address_Addr5", _billPaymentCheck.Address_Addr5)
                            insertStr1 = insertStr1 & ",Address_Addr5"
                            insertStr2 = insertStr2 & ",@Address_Addr5"
                        End If

                        If (_billPaymentCheck.Address_City <> "") Then
                            .Parameters.AddWithValue("@Address_City", _billPaymentCheck.Address_City)
                            insertStr1 = insertStr1 & ",Address_City"
                            insertStr2 = insertStr2 & ",@Address_City"
                        End If

                        If (_billPaymentCheck.Address_State <> "") Then
                            .Parameters.AddWithValue("@Address_State", _billPaymentCheck.Address_State)
                            insertStr1 = insertStr1 & ",Address_State"
                            insertStr2 = insertStr2 & ",@Address_State"
                        End If

                        If (_billPaymentCheck.Address_PostalCode <> "") Then
                            .Parameters.AddWithValue("@Address_PostalCode", _billPaymentCheck.Address_PostalCode)
                            insertStr1 = insertStr1 & ",Address_PostalCode"
                            insertStr2 = insertStr2 & ",@Address_PostalCode"
                        End If

                        If (_billPaymentCheck.Address_Country <> "") Then
                            .Parameters.AddWithValue("@Address_Country", _billPaymentCheck.Address_Country)
                            insertStr1 = insertStr1 & ",Address_Country"
                            insertStr2 = insertStr2 & ",@Address_Country"
                        End If

                        If (_billPaymentCheck.Address_Note <> "") Then
                            .Parameters.AddWithValue("@Address_Note", _billPaymentCheck.Address_Note)
                            insertStr1 = insertStr1 & ",Address_Note"
                            insertStr2 = insertStr2 & ",@Address_Note"
                        End If

                        If (_billPaymentCheck.IsToBePrinted <> "") Then
                            ' The same true/false parsing as the update applies here; any other
                            ' text throws.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_billPaymentCheck.IsToBePrinted))
                            insertStr1 = insertStr1 & ",IsToBePrinted"
                            insertStr2 = insertStr2 & ",@IsToBePrinted"
                        End If

                        If (_billPaymentCheck.ExternalGUID <> "") Then
                            .Parameters.AddWithValue("@ExternalGUID", _billPaymentCheck.ExternalGUID)
                            insertStr1 = insertStr1 & ",ExternalGUID"
                            insertStr2 = insertStr2 & ",@ExternalGUID"
                        End If

                        ' Any field left out of the column list gets the table's default for that
                        ' column, or NULL if it has none.
                        If (_billPaymentCheck.UserData <> "") Then
                            .Parameters.AddWithValue("@UserData", _billPaymentCheck.UserData)
                            insertStr1 = insertStr1 & ",UserData"
                            insertStr2 = insertStr2 & ",@UserData"
                        End If

                        ' Example: a record with only TxnID and Amount produces "INSERT INTO
                        ' billpaymentcheck ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        insertSQL = insertSQL & insertStr1 & " ) VALUES ( " & insertStr2 & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = insertSQL
                    End With

                    commandSQL.ExecuteNonQuery()
                    ' gRowsAdded rises only after a successful ExecuteNonQuery, so a failed INSERT
                    ' is not counted.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1

                End If

            Catch ex As Exception
                ' Disposes whichever command the shared field held when the exception happened.
                ' The next record assigns a new one.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The log includes insertSQL as it stood at the failure. After a conversion error
                ' it holds the partly built statement. After a failure in the existence check it
                ' still holds the previous record's statement, because insertSQL is reset only
                ' inside the two branches.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & _billPaymentCheck.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)
                ' NewError records the failure under TableNameQB with this record's TxnID, in
                ' addition to the log line above.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, _billPaymentCheck.TxnID, Nothing)
            End Try
        Next

        '-----------------------------------------------------------------------
        '   Now populating the subtable records
        For Each _billPaymentCheck As BillPaymentCheck In _billPaymentCheckList

            ' The second pass does not check whether a parent's own row was written, so children
            ' of a parent that failed in the first pass are still processed. The flag is tested
            ' once for each parent. appliedToTxnRetList must not be Nothing, since Count is read
            ' outside any Try.
            If (gSupportSubTablesPopulate = True) Then
                ' Populate applied to txn here (loop)
                If (_billPaymentCheck.appliedToTxnRetList.Count > 0) Then
                    ' Check for cancel event here.
                    If (gCancel = True) Then
                        ' Parents earlier in the list already have their child rows written when
                        ' this exit happens. Later parents get none.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' The inserts that follow add child rows with no existence check, so this call
                    ' runs first for the parent's TxnID. Parents with an empty list skip this
                    ' whole block and get only the delete in the Else below. The
                    ' call is outside any Try in this method, so an exception from it leaves the
                    ' method and the remaining parents are not processed.
                    DeleteChildRecordFromDB("appliedtotxnret", _billPaymentCheck.TxnID)
                    ' The status message is raised once per parent that has children, not once per
                    ' child.
                    RaiseEvent StatusEvent("Sending to database: " & "AppliedToTxnRet")
                    ' Both counters restart for each parent, so RecordEvent here gives the
                    ' position within one parent's child list, e.g. 2 and 4 for the second of four
                    ' children. The first pass instead reports position in the whole batch.
                    Dim progressCount As Long = 0
                    Dim progressTotal As Long = _billPaymentCheck.appliedToTxnRetList.Count

                    For Each appliedTotxnRetChild As AppliedToTxnRet In _billPaymentCheck.appliedToTxnRetList
                        Try
                            progressCount = progressCount + 1
                            ' CInt narrows the Long counters to Integer for the event arguments.
                            RaiseEvent RecordEvent(CInt(progressCount), CInt(progressTotal))
                            ' The column and value lists are reset for each child so no columns
                            ' carry over from the previous child.
                            insertStr1 = ""
                            insertStr2 = ""
                            insertSQL = "INSERT INTO appliedtotxnret ( "

                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' As in the parent INSERT, the child's TxnID is the only column
                                ' without a leading comma, so it must be non-empty for the lists
                                ' to start correctly.
                                If (appliedTotxnRetChild.TxnID <> "") Then
                                    .Parameters.AddWithValue("@TxnID", appliedTotxnRetChild.TxnID)
                                    insertStr1 = insertStr1 & "TxnID"
                                    insertStr2 = insertStr2 & "@TxnID"
                                End If

                                If (appliedTotxnRetChild.TxnType <> "") Then
                                    .Parameters.AddWithValue("@TxnType", appliedTotxnRetChild.TxnType)
                                    insertStr1 = insertStr1 & ",TxnType"
                                    insertStr2 = insertStr2 & ",@TxnType"
                                End If

                                If (appliedTotxnRetChild.TxnDate <> "") Then
                                    ' Child dates use the same current-culture parsing as the
                                    ' parent dates.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(appliedTotxnRetChild.TxnDate))
                                    insertStr1 = insertStr1 & ",TxnDate"
                                    insertStr2 = insertStr2 & ",@TxnDate"
                                End If

                                If (appliedTotxnRetChild.RefNumber <> "") Then
                                    .Parameters.AddWithValue("@RefNumber", appliedTotxnRetChild.RefNumber)
                                    insertStr1 = insertStr1 & ",RefNumber"
                                    insertStr2 = insertStr2 & ",@RefNumber"
                                End If

                                If (appliedTotxnRetChild.BalanceRemaining <> "") Then
                                    ' All decimal fields of the child use the invariant culture,
                                    ' matching the parent's amounts.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(appliedTotxnRetChild.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    insertStr1 = insertStr1 & ",BalanceRemaining"
                                    insertStr2 = insertStr2 & ",@BalanceRemaining"
                                End If

                                If (appliedTotxnRetChild.CreditRemaining <> "") Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(appliedTotxnRetChild.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    insertStr1 = insertStr1 & ",CreditRemaining"
                                    insertStr2 = insertStr2 & ",@CreditRemaining"
                                End If

                                If (appliedTotxnRetChild.CreditRemainingInHomeCurrency <> "") Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(appliedTotxnRetChild.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    insertStr1 = insertStr1 & ",CreditRemainingInHomeCurrency"
                                    insertStr2 = insertStr2 & ",@CreditRemainingInHomeCurrency"
                                End If

                                If (appliedTotxnRetChild.RefundAmountInHomeCurrency <> "") Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(appliedTotxnRetChild.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    insertStr1 = insertStr1 & ",RefundAmountInHomeCurrency"
                                    insertStr2 = insertStr2 & ",@RefundAmountInHomeCurrency"
                                End If

                                If (appliedTotxnRetChild.Amount <> "") Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(appliedTotxnRetChild.Amount, Globalization.CultureInfo.InvariantCulture))
                                    insertStr1 = insertStr1 & ",Amount"
                                    insertStr2 = insertStr2 & ",@Amount"
                                End If

                                If (appliedTotxnRetChild.DiscountAmount <> "") Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(appliedTotxnRetChild.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    insertStr1 = insertStr1 & ",DiscountAmount"
                                    insertStr2 = insertStr2 & ",@DiscountAmount"
                                End If

                                If (appliedTotxnRetChild.DiscountAccountRef_ListID <> "") Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", appliedTotxnRetChild.DiscountAccountRef_ListID)
                                    insertStr1 = insertStr1 & ",DiscountAccountRef_ListID"
                                    insertStr2 = insertStr2 & ",@DiscountAccountRef_ListID"
                                End If

                                If (appliedTotxnRetChild.DiscountAccountRef_FullName <> "") Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", appliedTotxnRetChild.DiscountAccountRef_FullName)
                                    insertStr1 = insertStr1 & ",DiscountAccountRef_FullName"
                                    insertStr2 = insertStr2 & ",@DiscountAccountRef_FullName"
                                End If

                                If (appliedTotxnRetChild.DiscountClassRef_ListID <> "") Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", appliedTotxnRetChild.DiscountClassRef_ListID)
                                    insertStr1 = insertStr1 & ",DiscountClassRef_ListID"
                                    insertStr2 = insertStr2 & ",@DiscountClassRef_ListID"
                                End If

                                If (appliedTotxnRetChild.DiscountClassRef_FullName <> "") Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", appliedTotxnRetChild.DiscountClassRef_FullName)
                                    insertStr1 = insertStr1 & ",DiscountClassRef_FullName"
                                    insertStr2 = insertStr2 & ",@DiscountClassRef_FullName"
                                End If

                                If (appliedTotxnRetChild.PARENT_IDKEY <> "") Then
                                    ' PARENT_IDKEY is copied from the child's own property. This
                                    ' method does not fill it from the parent's TxnID, so the link
                                    ' depends on what the child already holds.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", appliedTotxnRetChild.PARENT_IDKEY)
                                    insertStr1 = insertStr1 & ",PARENT_IDKEY"
                                    insertStr2 = insertStr2 & ",@PARENT_IDKEY"
                                End If

                                If (CStr(appliedTotxnRetChild.SeqNum) <> "") Then
                                    ' SeqNum is converted to text and parsed back to an integer,
                                    ' so any value whose text is a whole number within Int32 range
                                    ' is written. Other text throws and only this child is
                                    ' skipped.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(CStr(appliedTotxnRetChild.SeqNum)))
                                    insertStr1 = insertStr1 & ",SeqNum"
                                    insertStr2 = insertStr2 & ",@SeqNum"
                                End If

                                ' The statement is assembled exactly as for the parent INSERT,
                                ' e.g. "INSERT INTO appliedtotxnret ( TxnID,Amount ) VALUES (
                                ' @TxnID,@Amount )".
                                insertSQL = insertSQL & insertStr1 & " ) VALUES ( " & insertStr2 & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = insertSQL
                            End With
                            ' No counter rises for child rows; gRowsAdded and gRowsUpdated count
                            ' parent rows only.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' Errors are caught per child, so one bad child skips only itself. The
                            ' delete for the parent ran before the inserts, so that child is
                            ' absent from the table afterward.
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            ' The log line names the child's TxnID, not the parent's.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & appliedTotxnRetChild.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)
                            ' Child failures are recorded under "AppliedToTxnRet" rather than
                            ' under TableNameQB.
                            NewError("AppliedToTxnRet", "Populating Sql server db", ex.Message, appliedTotxnRetChild.TxnID, Nothing)
                        End Try
                    Next
                Else
                    ' Parents on this path are not checked against gCancel, because the cancel
                    ' check sits only in the branch for non-empty lists.
                    DeleteChildRecordFromDB("appliedtotxnret", _billPaymentCheck.TxnID)
                End If
            End If
        Next

    End Sub 'SQLserverPopulate
#End Region

End Class
