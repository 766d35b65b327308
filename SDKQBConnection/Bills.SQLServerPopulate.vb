' Copies a list of Bill objects into SQL Server using parameterized UPDATE and INSERT statements
' that are built one field at a time. The method first walks the list to write each bill's header
' row. When sub-table population is switched on, it walks the list four more times: for linked
' transactions, expense lines, item lines, and item group lines, where each group also carries its
' own nested item lines. Every statement reuses state shared with the rest of the class: the open
' connection oConnSQL, the command variable commandSQL, the cancel flag gCancel, and the progress
' and row counters. The child passes start only after the whole header loop has finished. So each
' bill's header row has already been written, or its failure logged, before any of its child rows
' are touched.
Imports System.Data.SqlClient

Partial Public Class Bills

#Region "Fields"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Writes every bill in _billList to the bill table, updating rows whose TxnID already exists
    ''' and inserting the rest. When sub-table population is on, it then rebuilds each bill's linked
    ''' transactions, expense lines, item lines and item group lines, including the item lines
    ''' nested in each group. Every statement runs on oConnSQL, which must already be open. Only the
    ''' delete and the inserts of one group's nested item lines run in a transaction; every other
    ''' statement stands on its own, and work done before a cancel or a failure stays in the
    ''' database. A failing row is logged and reported through NewError, and the loop moves on to
    ''' the next row. Only cancellation ends the method early.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _billList As List(Of Bill))

        ' Holds the SQL text of the statement being built. It is declared outside every loop so
        ' that each Catch can log it. If a conversion threw partway through building, the logged
        ' text is only the part assembled up to that point.
        Dim query As String = ""
        ' Collects the column names for an INSERT. A column name is appended only in the same step
        ' that appends the matching parameter to vvalues, and that step also adds the parameter to
        ' the command. The two lists therefore stay aligned position by position, which INSERT ...
        ' VALUES relies on.
        Dim vfields As String = ""
        ' Collects the parameter placeholders for an INSERT, in the same order as vfields. Adding
        ' a field to only one of the two lists would shift every value after it into the wrong
        ' column, or leave a count mismatch that SQL Server rejects.
        Dim vvalues As String = ""
        Dim vwhere As String = ""
        ' Receives the COUNT(*) result for the existence check. It is declared as Object, so the
        ' later comparison vnum > 0 is done late-bound on the boxed Integer that ExecuteScalar
        ' returns. Because it starts at 0, the first bill takes the insert branch when no count is
        ' run before it.
        Dim vnum As Object = 0

        ' The whole header write for one bill sits inside a single Try. A bad date, number or
        ' boolean, or a SQL error, loses only this bill's header row, and the loop carries on with
        ' the next bill.
        For Each oBill In _billList
            Try

                ' The status text is raised once per bill before any SQL runs, so a listener sees
                ' it even for a bill whose write later fails.
                RaiseEvent StatusEvent("Sending to database: Bill")
                ' gRecordSent is a running count kept outside this method, measured against
                ' gtotalRecord. It is incremented before the cancel check, so a bill seen at the
                ' moment of cancel is already counted in the progress figure.
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Cancellation is checked once per bill, before any statement for that bill runs.
                ' Bills written earlier stay in the database. Exit Sub also skips every sub-table
                ' pass below, so no child rows are touched for any bill in the list.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Checking if record already exist in  db
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' Looks up the bill's TxnID with a parameter rather than pasting it into the
                    ' SQL text. The check runs only when user data support is on, when gAppendData
                    ' is empty, or during a refresh. Otherwise vnum keeps its current value and
                    ' decides the branch by itself.
                    query = "SELECT COUNT(*) FROM bill WHERE TxnID = @TxnID"
                    commandSQL = New SqlClient.SqlCommand(query, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", oBill.TxnID)
                    ' COUNT(*) comes back as an Integer. A result of 0 sends the bill to the
                    ' insert branch, and 1 or more sends it to the update branch. With two rows
                    ' sharing one TxnID, the count is 2 and the UPDATE below changes both rows,
                    ' because its WHERE matches both.
                    vnum = commandSQL.ExecuteScalar
                    ' The count command is disposed at once. commandSQL is then pointed at a new
                    ' command for the update or insert.
                    commandSQL.Dispose()
                End If

                ' The update branch applies only to a positive count. A zero count, or a vnum left
                ' at 0, leads to an INSERT.
                If vnum > 0 Then

                    ' The SET list is built by appending. TimeCreated is added with no leading
                    ' comma and every later field with one. So when TimeCreated is empty, the text
                    ' starts with "Set ," and the Replace call further down removes that stray
                    ' comma.
                    query = "UPDATE bill Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        'create standard fields as parameters

                        If oBill.TimeCreated <> "" Then
                            ' Convert.ToDateTime on a string parses with the current culture. Text
                            ' it cannot read throws FormatException into this bill's Catch, so the
                            ' whole header update is dropped. An empty TimeCreated leaves the
                            ' column unchanged rather than clearing it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oBill.TimeCreated))
                            query = query & "TimeCreated =@TimeCreated"
                        End If

                        ' From here on every SET item starts with a comma. Example: TimeCreated
                        ' empty and EditSequence set gives "UPDATE bill Set
                        ' ,EditSequence=@EditSequence", which is repaired later.
                        If oBill.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oBill.TimeModified))
                            query = query & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is sent as text exactly as received. Like every optional
                        ' field in this update, an empty value means the column keeps whatever it
                        ' already holds.
                        If oBill.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oBill.EditSequence)
                            query = query & ",EditSequence=@EditSequence"
                        End If

                        If oBill.TxnNumber <> "" Then
                            ' Integer.Parse accepts whole numbers only. "17" is stored as 17.
                            ' "17.0", text, or anything above 2147483647 throws into the Catch and
                            ' the bill's update is lost.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oBill.TxnNumber))
                            query = query & ",TxnNumber=@TxnNumber"
                        End If

                        ' The vendor ListID and FullName are tested separately. A bill that has
                        ' only one of them updates only that column, and the other keeps its
                        ' earlier value in the row.
                        If oBill.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", oBill.VendorRef_ListID)
                            query = query & ",VendorRef_ListID=@VendorRef_ListID"
                        End If

                        ' Sent as a string parameter, so AddWithValue gives it an NVarChar type.
                        ' Quotes or other characters in the name need no escaping in the SQL text.
                        If oBill.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", oBill.VendorRef_FullName)
                            query = query & ",VendorRef_FullName=@VendorRef_FullName"
                        End If

                        ' Each vendor address part is written only when it is non-empty. Example:
                        ' if Addr1 is set but Addr2 is empty, only Addr1 changes, and an Addr2
                        ' stored by an earlier run stays in the row.
                        If oBill.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", oBill.VendorAddress_Addr1)
                            query = query & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        End If

                        If oBill.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", oBill.VendorAddress_Addr2)
                            query = query & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        End If


                        ' Addr3 through Addr5 follow the same rule: an empty part is left out of
                        ' the SET list rather than cleared.
                        If oBill.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", oBill.VendorAddress_Addr3)
                            query = query & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        End If

                        If oBill.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", oBill.VendorAddress_Addr4)
                            query = query & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        End If

                        If oBill.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", oBill.VendorAddress_Addr5)
                            query = query & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        End If

                        ' City, State, PostalCode and Country are each optional on their own. A
                        ' partial address updates only the parts it carries.
                        If oBill.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", oBill.VendorAddress_City)
                            query = query & ",VendorAddress_City=@VendorAddress_City"
                        End If

                        If oBill.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", oBill.VendorAddress_State)
                            query = query & ",VendorAddress_State=@VendorAddress_State"
                        End If

                        If oBill.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", oBill.VendorAddress_PostalCode)
                            query = query & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        End If

                        If oBill.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", oBill.VendorAddress_Country)
                            query = query & ",VendorAddress_Country=@VendorAddress_Country"
                        End If

                        ' The address note goes to its own column, and it follows the same
                        ' empty-means-unchanged rule.
                        If oBill.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", oBill.VendorAddress_Note)
                            query = query & ",VendorAddress_Note=@VendorAddress_Note"
                        End If

                        ' The account reference pair is handled like the vendor pair: ListID and
                        ' FullName are independent, and each is updated only when present.
                        If oBill.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", oBill.APAccountRef_ListID)
                            query = query & ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If

                        If oBill.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", oBill.APAccountRef_FullName)
                            query = query & ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If

                        ' The transaction date is parsed with the current culture, like
                        ' TimeCreated. A value the machine cannot read fails the whole header
                        ' update for this bill.
                        If oBill.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oBill.TxnDate))
                            query = query & ",TxnDate=@TxnDate"
                        End If

                        ' The due date is optional. If it is missing from the source, an existing
                        ' due date in the row is kept.
                        If oBill.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oBill.DueDate))
                            query = query & ",DueDate=@DueDate"
                        End If

                        If oBill.AmountDue <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so the decimal
                            ' separator is always ".". For example, "12.50" reads as 12.5 on any
                            ' machine.
                            .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(oBill.AmountDue, Globalization.CultureInfo.InvariantCulture))
                            query = query & ",AmountDue=@AmountDue"
                        End If

                        ' The currency reference pair is sent as text. An empty pair leaves the
                        ' row's currency columns as they are.
                        If oBill.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oBill.CurrencyRef_ListID)
                            query = query & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If oBill.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oBill.CurrencyRef_FullName)
                            query = query & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' The invariant culture treats "," as a group separator, not a decimal
                        ' point. So "1.25" becomes 1.25, but "1,25" becomes 125. The value must
                        ' use "." for its fraction.
                        If oBill.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oBill.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            query = query & ",ExchangeRate=@ExchangeRate"
                        End If

                        ' Convert.ToBoolean on a string accepts only "true" or "false", in any
                        ' letter case and with surrounding spaces allowed. "1", "0", "yes" or "Y"
                        ' throw FormatException, and the bill's update is abandoned.
                        If oBill.ClearExpenseLines <> "" Then
                            .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(oBill.ClearExpenseLines))
                            query = query & ",ClearExpenseLines=@ClearExpenseLines"
                        End If

                        ' Same boolean rule as ClearExpenseLines: anything other than true or
                        ' false text fails the row.
                        If oBill.ClearItemLines <> "" Then
                            .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(oBill.ClearItemLines))
                            query = query & ",ClearItemLines=@ClearItemLines"
                        End If


                        ' The home-currency amount goes through the same invariant Decimal parse
                        ' as AmountDue. "1500.75" is stored as 1500.75 whatever the machine's
                        ' locale is.
                        If oBill.AmountDueInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(oBill.AmountDueInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            query = query & ",AmountDueInHomeCurrency=@AmountDueInHomeCurrency"
                        End If

                        ' RefNumber is kept as text, so leading zeros such as "007" survive
                        ' unchanged.
                        If oBill.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oBill.RefNumber)
                            query = query & ",RefNumber=@RefNumber"
                        End If

                        ' Terms reference pair: each half is written only when non-empty.
                        If oBill.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oBill.TermsRef_ListID)
                            query = query & ",TermsRef_ListID=@TermsRef_ListID"
                        End If

                        If oBill.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oBill.TermsRef_FullName)
                            query = query & ",TermsRef_FullName=@TermsRef_FullName"
                        End If

                        ' The placeholder is named @FooMemo while the column is [Memo]. The name
                        ' in the SQL text and the name given to AddWithValue must match exactly,
                        ' or SQL Server reports an undeclared variable. The brackets quote the
                        ' column name as an identifier.
                        If oBill.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", oBill.Memo)
                            query = query & ",[Memo]=@FooMemo"
                        End If

                        ' Boolean text again: "true" or "false" only. The parsed value is sent as
                        ' a Boolean, which maps to a bit column.
                        If oBill.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oBill.IsTaxIncluded))
                            query = query & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' Sales tax code reference pair, sent as text and updated half by half.
                        If oBill.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oBill.SalesTaxCodeRef_ListID)
                            query = query & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If oBill.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oBill.SalesTaxCodeRef_FullName)
                            query = query & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        ' The paid flag follows the same true/false parsing rule as the other
                        ' boolean fields.
                        If oBill.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(oBill.IsPaid))
                            query = query & ",IsPaid=@IsPaid"
                        End If

                        ' The open amount is an invariant Decimal parse, so "0.00" becomes 0 and
                        ' "-12.5" becomes -12.5.
                        If oBill.OpenAmount <> "" Then
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(oBill.OpenAmount, Globalization.CultureInfo.InvariantCulture))
                            query = query & ",OpenAmount=@OpenAmount"
                        End If

                        ' ExternalGUID is stored as the received string. It is not parsed into a
                        ' Guid, so any text passes through.
                        If oBill.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oBill.ExternalGUID)
                            query = query & ",ExternalGUID=@ExternalGUID"
                        End If


                        ' LSData is set to an empty string on every update, whatever the bill
                        ' holds. Because it is unconditional, the SET list is never empty. Even a
                        ' bill with every optional field blank yields "UPDATE bill Set
                        ' ,LSData=@LSData WHERE TxnID=@TxnID", which the Replace call turns into
                        ' valid SQL.
                        .Parameters.AddWithValue("@LSData", "")
                        query = query & ",LSData=@LSData"

                        ' UserData is written only when present. An update never blanks a UserData
                        ' value stored earlier.
                        If oBill.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oBill.UserData)
                            query = query & ",UserData=@UserData"
                        End If

                        ' If(oBill.TxnID, "") turns Nothing into an empty string so the parameter
                        ' always has a value. With an empty TxnID, the WHERE matches only rows
                        ' whose TxnID is the empty string.
                        .Parameters.AddWithValue("@TxnID", If(oBill.TxnID, ""))
                        query = query & " WHERE TxnID=@TxnID"

                        'execute update
                        query = query.Replace("UPDATE bill Set ,", "UPDATE bill Set ")
                        ' The command runs on the shared oConnSQL with plain text. No transaction
                        ' object is attached here, so the update takes effect as its own
                        ' statement.
                        .Connection = oConnSQL
                        .CommandType = Data.CommandType.Text
                        .CommandText = query
                    End With
                    'execute update
                    commandSQL.ExecuteNonQuery()

                    ' gRowsUpdated goes up by one as soon as ExecuteNonQuery returns without
                    ' throwing. The affected-row count it returns is ignored, so an update that
                    ' matched two rows still counts as one.
                    GlobalVariable.gRowsUpdated += 1

                Else
                    ' Both lists are reset for each bill. Without this, the previous bill's
                    ' columns would be carried into this INSERT.
                    vfields = ""
                    vvalues = ""
                    query = "INSERT INTO bill ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        'create standard fields as parameters

                        If oBill.TxnID <> "" Then
                            ' TxnID is appended first with no leading comma, and every later
                            ' column carries one. When TxnID is empty, the column list starts with
                            ' a comma, which TrimStart removes when the statement is assembled.
                            .Parameters.AddWithValue("@TxnID", oBill.TxnID)
                            vfields = vfields & "TxnID"
                            vvalues = vvalues & "@TxnID"
                        End If

                        If oBill.TimeCreated <> "" Then
                            ' The same current-culture date parse as in the update branch. A
                            ' failure aborts this bill's insert and nothing is written for its
                            ' header.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oBill.TimeCreated))
                            vfields = vfields & ",TimeCreated"
                            vvalues = vvalues & ",@TimeCreated"
                        End If

                        If oBill.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oBill.TimeModified))
                            vfields = vfields & ",TimeModified"
                            vvalues = vvalues & ",@TimeModified"
                        End If

                        If oBill.EditSequence <> "" Then
                            ' An empty EditSequence is simply left out of the column list, so the
                            ' new row gets whatever the table supplies for that column.
                            .Parameters.AddWithValue("@EditSequence", oBill.EditSequence)
                            vfields = vfields & ",EditSequence"
                            vvalues = vvalues & ",@EditSequence"
                        End If

                        If oBill.TxnNumber <> "" Then
                            ' Whole-number parse: "17" works, while "17.0" or an overflow throws
                            ' into the Catch before the INSERT runs.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oBill.TxnNumber))
                            vfields = vfields & ",TxnNumber"
                            vvalues = vvalues & ",@TxnNumber"
                        End If

                        ' The vendor reference halves are independent here too. A bill with only a
                        ' FullName inserts a row with no ListID value.
                        If oBill.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", oBill.VendorRef_ListID)
                            vfields = vfields & ",VendorRef_ListID"
                            vvalues = vvalues & ",@VendorRef_ListID"
                        End If

                        If oBill.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", oBill.VendorRef_FullName)
                            vfields = vfields & ",VendorRef_FullName"
                            vvalues = vvalues & ",@VendorRef_FullName"
                        End If

                        If oBill.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", oBill.APAccountRef_ListID)
                            vfields = vfields & ",APAccountRef_ListID"
                            vvalues = vvalues & ",@APAccountRef_ListID"
                        End If

                        If oBill.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", oBill.APAccountRef_FullName)
                            vfields = vfields & ",APAccountRef_FullName"
                            vvalues = vvalues & ",@APAccountRef_FullName"
                        End If

                        ' The transaction date is inserted only when present. Like every optional
                        ' column in this branch, an empty value is left out rather than sent as
                        ' NULL.
                        If oBill.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oBill.TxnDate))
                            vfields = vfields & ",TxnDate"
                            vvalues = vvalues & ",@TxnDate"
                        End If

                        If oBill.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oBill.DueDate))
                            vfields = vfields & ",DueDate"
                            vvalues = vvalues & ",@DueDate"
                        End If

                        If oBill.AmountDue <> "" Then
                            ' The invariant Decimal parse means "2500.00" is stored as 2500 and
                            ' "2,500.00" as 2500, since "," is read as a group separator.
                            .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(oBill.AmountDue, Globalization.CultureInfo.InvariantCulture))
                            vfields = vfields & ",AmountDue"
                            vvalues = vvalues & ",@AmountDue"
                        End If

                        If oBill.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oBill.CurrencyRef_ListID)
                            vfields = vfields & ",CurrencyRef_ListID"
                            vvalues = vvalues & ",@CurrencyRef_ListID"
                        End If

                        If oBill.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oBill.CurrencyRef_FullName)
                            vfields = vfields & ",CurrencyRef_FullName"
                            vvalues = vvalues & ",@CurrencyRef_FullName"
                        End If

                        If oBill.ExchangeRate <> "" Then
                            ' "1,25" becomes 125 here as well. The fraction must be written with
                            ' ".".
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oBill.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            vfields = vfields & ",ExchangeRate"
                            vvalues = vvalues & ",@ExchangeRate"
                        End If

                        If oBill.ClearExpenseLines <> "" Then
                            ' Only "true" or "false" text is accepted. Anything else throws and
                            ' the bill gets no header row.
                            .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(oBill.ClearExpenseLines))
                            vfields = vfields & ",ClearExpenseLines"
                            vvalues = vvalues & ",@ClearExpenseLines"
                        End If

                        If oBill.ClearItemLines <> "" Then
                            .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(oBill.ClearItemLines))
                            vfields = vfields & ",ClearItemLines"
                            vvalues = vvalues & ",@ClearItemLines"
                        End If


                        If oBill.AmountDueInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(oBill.AmountDueInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            vfields = vfields & ",AmountDueInHomeCurrency"
                            vvalues = vvalues & ",@AmountDueInHomeCurrency"
                        End If

                        ' RefNumber is inserted as text with any leading zeros intact.
                        If oBill.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oBill.RefNumber)
                            vfields = vfields & ",RefNumber"
                            vvalues = vvalues & ",@RefNumber"
                        End If

                        If oBill.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oBill.TermsRef_ListID)
                            vfields = vfields & ",TermsRef_ListID"
                            vvalues = vvalues & ",@TermsRef_ListID"
                        End If

                        If oBill.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oBill.TermsRef_FullName)
                            vfields = vfields & ",TermsRef_FullName"
                            vvalues = vvalues & ",@TermsRef_FullName"
                        End If

                        If oBill.Memo <> "" Then
                            ' Uses the same @FooMemo placeholder and bracketed [Memo] column as
                            ' the update, and both names must stay in step.
                            .Parameters.AddWithValue("@FooMemo", oBill.Memo)
                            vfields = vfields & ",[Memo]"
                            vvalues = vvalues & ",@FooMemo"
                        End If

                        If oBill.IsTaxIncluded <> "" Then
                            ' Boolean text is parsed before the statement exists, so a bad value
                            ' stops the insert before any SQL is sent.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oBill.IsTaxIncluded))
                            vfields = vfields & ",IsTaxIncluded"
                            vvalues = vvalues & ",@IsTaxIncluded"
                        End If

                        If oBill.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oBill.SalesTaxCodeRef_ListID)
                            vfields = vfields & ",SalesTaxCodeRef_ListID"
                            vvalues = vvalues & ",@SalesTaxCodeRef_ListID"
                        End If

                        If oBill.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oBill.SalesTaxCodeRef_FullName)
                            vfields = vfields & ",SalesTaxCodeRef_FullName"
                            vvalues = vvalues & ",@SalesTaxCodeRef_FullName"
                        End If

                        If oBill.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(oBill.IsPaid))
                            vfields = vfields & ",IsPaid"
                            vvalues = vvalues & ",@IsPaid"
                        End If


                        ' In this branch the vendor address columns come after IsPaid, while in
                        ' the update they come near the top. Order does not matter, because each
                        ' column and its placeholder are appended in the same step.
                        If oBill.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", oBill.VendorAddress_Addr1)
                            vfields = vfields & ",VendorAddress_Addr1"
                            vvalues = vvalues & ",@VendorAddress_Addr1"
                        End If

                        If oBill.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", oBill.VendorAddress_Addr2)
                            vfields = vfields & ",VendorAddress_Addr2"
                            vvalues = vvalues & ",@VendorAddress_Addr2"
                        End If


                        ' Address parts three to five are each inserted only when non-empty. An
                        ' address with two lines fills Addr1 and Addr2 only.
                        If oBill.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", oBill.VendorAddress_Addr3)
                            vfields = vfields & ",VendorAddress_Addr3"
                            vvalues = vvalues & ",@VendorAddress_Addr3"
                        End If

                        If oBill.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", oBill.VendorAddress_Addr4)
                            vfields = vfields & ",VendorAddress_Addr4"
                            vvalues = vvalues & ",@VendorAddress_Addr4"
                        End If


                        If oBill.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", oBill.VendorAddress_Addr5)
                            vfields = vfields & ",VendorAddress_Addr5"
                            vvalues = vvalues & ",@VendorAddress_Addr5"
                        End If

                        ' City, state, postal code, country and note each stand alone. A missing
                        ' part is just absent from the column list.
                        If oBill.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", oBill.VendorAddress_City)
                            vfields = vfields & ",VendorAddress_City"
                            vvalues = vvalues & ",@VendorAddress_City"
                        End If

                        If oBill.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", oBill.VendorAddress_State)
                            vfields = vfields & ",VendorAddress_State"
                            vvalues = vvalues & ",@VendorAddress_State"
                        End If

                        If oBill.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", oBill.VendorAddress_PostalCode)
                            vfields = vfields & ",VendorAddress_PostalCode"
                            vvalues = vvalues & ",@VendorAddress_PostalCode"
                        End If

                        If oBill.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", oBill.VendorAddress_Country)
                            vfields = vfields & ",VendorAddress_Country"
                            vvalues = vvalues & ",@VendorAddress_Country"
                        End If

                        If oBill.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", oBill.VendorAddress_Note)
                            vfields = vfields & ",VendorAddress_Note"
                            vvalues = vvalues & ",@VendorAddress_Note"
                        End If


                        ' Same invariant Decimal rule as AmountDue, so "0.00" is stored as 0.
                        If oBill.OpenAmount <> "" Then
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(oBill.OpenAmount, Globalization.CultureInfo.InvariantCulture))
                            vfields = vfields & ",OpenAmount"
                            vvalues = vvalues & ",@OpenAmount"
                        End If

                        ' Stored as the received text, not converted to a Guid.
                        If oBill.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oBill.ExternalGUID)
                            vfields = vfields & ",ExternalGUID"
                            vvalues = vvalues & ",@ExternalGUID"
                        End If

                        ' UserData is inserted only when present. Unlike the update branch, this
                        ' INSERT never names LSData.
                        If oBill.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oBill.UserData)
                            vfields = vfields & ",UserData"
                            vvalues = vvalues & ",@UserData"
                        End If


                        ' TrimStart strips the leading comma left when TxnID was empty. Example:
                        ' with only TimeCreated and AmountDue set, vfields is
                        ' ",TimeCreated,AmountDue" and the text becomes "INSERT INTO bill (
                        ' TimeCreated,AmountDue ) VALUES ( @TimeCreated,@AmountDue )". With every
                        ' field empty, the lists are blank, SQL Server rejects the statement, and
                        ' the Catch logs it.
                        query = query & vfields.TrimStart(","c) & " ) " & "VALUES ( " & vvalues.TrimStart(","c) & " )"

                        'execute insert
                        .Connection = oConnSQL
                        ' Plain-text command on the shared connection. The insert takes effect on
                        ' its own, independent of other bills.
                        .CommandType = Data.CommandType.Text
                        .CommandText = query
                    End With

                    'execute insert
                    commandSQL.ExecuteNonQuery()

                    ' gRowsAdded counts only header inserts that returned without an exception.
                    ' Child rows written later never touch this counter or gRowsUpdated.
                    GlobalVariable.gRowsAdded += 1
                End If

            Catch ex As Exception
                ' On any failure the current command is disposed. The log entry then records the
                ' TxnID, the SQL text as far as it was built (parameter values are not included)
                ' and the exception message.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' TableNameQB is passed to NewError as the table name for header failures. The
                ' loop then moves to the next bill instead of stopping.
                glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & oBill.TxnID & ". " & query & " " & ex.Message, gMyName, False)
                'add sql error
                NewError(TableNameQB, "Populating Sql Server db", ex.Message, oBill.TxnID, Nothing)
            End Try
        Next

        'end bill
        'start linkedtxnRet header table
        If gSupportSubTablesPopulate = True Then


            'start linkedtxnRet header table
            For Each oBill In _billList
                ' A bill whose linked transaction list is empty only gets the delete of its old
                ' rows, in the Else branch. The cancel check below only runs for bills that have
                ' at least one line.
                If oBill.linkedTxnList.Count > 0 Then
                    ' A cancel here stops at a bill boundary. Earlier bills already have their new
                    ' linked rows, and later bills keep whatever linked rows they had, because
                    ' their delete has not run yet.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'first delete all children data from last time
                    DeleteChildRecordFromDB("linkedtxnret", oBill.TxnID)

                    ' Raised once per bill that has linked transactions. Bills with an empty list
                    ' never raise it.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                    ' The progress counters are declared inside the bill's branch, so they restart
                    ' for every bill. A bill with three linked transactions reports 1 of 3, 2 of
                    ' 3, 3 of 3, and the next bill starts again at 1.
                    Dim vrecGlob As Long = 0
                    Dim vrecCount As Long = oBill.linkedTxnList.Count

                    ' Each linked transaction has its own Try, so one bad row is logged and
                    ' skipped while the rest of the bill's rows are still inserted.
                    For Each LinkedTxn As LinkedTxn In oBill.linkedTxnList

                        Try
                            'update status
                            vrecGlob = vrecGlob + 1
                            'update status about number of records
                            RaiseEvent RecordEvent(vrecGlob, vrecCount)

                            ' The lists and query are reset for each linked row, so no column from
                            ' the previous row leaks into this INSERT.
                            vfields = ""
                            vvalues = ""
                            query = "INSERT INTO linkedtxnret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                'create standard fields as parameters

                                If LinkedTxn.TxnID <> "" Then
                                    ' This TxnID belongs to the linked transaction, not to oBill.
                                    ' The same value is what the Catch logs and passes to NewError
                                    ' for this row.
                                    .Parameters.AddWithValue("@TxnID", LinkedTxn.TxnID)
                                    vfields = vfields & "TxnID"
                                    vvalues = vvalues & "@TxnID"
                                End If

                                If LinkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", LinkedTxn.TxnType)
                                    vfields = vfields & ",TxnType"
                                    vvalues = vvalues & ",@TxnType"
                                End If

                                If LinkedTxn.TxnDate <> "" Then
                                    ' Current-culture date parse. An unreadable date throws before
                                    ' the INSERT, and only this linked row is lost.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(LinkedTxn.TxnDate))
                                    vfields = vfields & ",TxnDate"
                                    vvalues = vvalues & ",@TxnDate"
                                End If

                                If LinkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", LinkedTxn.RefNumber)
                                    vfields = vfields & ",RefNumber"
                                    vvalues = vvalues & ",@RefNumber"
                                End If

                                ' LinkType is copied as text with no check against a fixed set of
                                ' values.
                                If LinkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", LinkedTxn.LinkType)
                                    vfields = vfields & ",LinkType"
                                    vvalues = vvalues & ",@LinkType"
                                End If

                                If LinkedTxn.Amount <> "" Then
                                    ' The linked amount uses the invariant Decimal parse: "99.90"
                                    ' is stored as 99.9.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(LinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                    vfields = vfields & ",Amount"
                                    vvalues = vvalues & ",@Amount"
                                End If

                                If LinkedTxn.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied unchanged when non-empty. An empty
                                    ' value leaves the column out of the INSERT.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", LinkedTxn.PARENT_IDKEY)
                                    vfields = vfields & ",PARENT_IDKEY"
                                    vvalues = vvalues & ",@PARENT_IDKEY"
                                End If

                                'add next sequence number
                                If CStr(LinkedTxn.SeqNum) <> "" Then
                                    ' CStr turns SeqNum into text for the emptiness test, and
                                    ' Integer.Parse then reads it as a whole number. "4" is stored
                                    ' as 4, while text such as "4a" throws into this row's Catch.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(LinkedTxn.SeqNum))
                                    vfields = vfields & ",SeqNum"
                                    vvalues = vvalues & ",@SeqNum"
                                End If

                                ' Assembled the same way as the header insert. TrimStart removes
                                ' the leading comma when the linked TxnID was empty.
                                query = query & vfields.TrimStart(","c) & " ) " & "VALUES ( " & vvalues.TrimStart(","c) & " )"

                                'execute insert
                                .Connection = oConnSQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = query
                            End With
                            ' The return value is ignored and no row counter is incremented for
                            ' child rows.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' Logs the linked transaction's own TxnID, not the bill's, and reports
                            ' the failure under the name LinkedTxn.
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & LinkedTxn.TxnID & ". " & query & " " & ex.Message, gMyName, False)
                            'add sql error
                            NewError("LinkedTxn", "Populating Sql Server db", ex.Message, LinkedTxn.TxnID, Nothing)
                        End Try

                    Next
                Else
                    DeleteChildRecordFromDB("linkedtxnret", oBill.TxnID)
                End If
            Next

            'end linkedtxnRet header table
            'start expenselineRet header table
            For Each oBill In _billList
                ' A bill with no expense lines only gets the delete, and the cancel check only
                ' runs for bills with lines.
                If oBill.expenseLineRetList.Count > 0 Then
                    ' Same cancel point as the linked pass, checked before this bill's old expense
                    ' lines are deleted. A cancel therefore leaves this bill's existing expense
                    ' rows in place.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'first delete all children data from last time
                    DeleteChildRecordFromDB("expenselineret", oBill.TxnID)

                    ' The status text is raised once per bill that has expense lines.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                    ' Per-bill counters: a bill with two expense lines reports 1 of 2, then 2 of
                    ' 2.
                    Dim vrecGlob As Long = 0
                    Dim vrecCount As Long = oBill.expenseLineRetList.Count

                    ' One Try per expense line, so a bad amount on one line does not stop the
                    ' bill's other lines.
                    For Each ExpenseLineRet As ExpenseLineRet In oBill.expenseLineRetList

                        Try
                            'update status
                            vrecGlob = vrecGlob + 1
                            'update status about number of records
                            RaiseEvent RecordEvent(vrecGlob, vrecCount)

                            vfields = ""
                            vvalues = ""
                            query = "INSERT INTO expenselineret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                'create standard fields as parameters

                                If ExpenseLineRet.TxnLineID <> "" Then
                                    ' TxnLineID comes first with no leading comma. When it is
                                    ' empty, the TrimStart at assembly time removes the comma left
                                    ' in front of the next column.
                                    .Parameters.AddWithValue("@TxnLineID", ExpenseLineRet.TxnLineID)
                                    vfields = vfields & "TxnLineID"
                                    vvalues = vvalues & "@TxnLineID"
                                End If

                                If ExpenseLineRet.AccountRef_ListID <> "" Then
                                    ' The account reference halves are independent. A line with
                                    ' only a FullName inserts no ListID.
                                    .Parameters.AddWithValue("@AccountRef_ListID", ExpenseLineRet.AccountRef_ListID)
                                    vfields = vfields & ",AccountRef_ListID"
                                    vvalues = vvalues & ",@AccountRef_ListID"
                                End If

                                If ExpenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", ExpenseLineRet.AccountRef_FullName)
                                    vfields = vfields & ",AccountRef_FullName"
                                    vvalues = vvalues & ",@AccountRef_FullName"
                                End If

                                If ExpenseLineRet.Amount <> "" Then
                                    ' Parsed with the invariant culture, and failure throws into
                                    ' this line's Catch.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ExpenseLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    vfields = vfields & ",Amount"
                                    vvalues = vvalues & ",@Amount"
                                End If


                                If ExpenseLineRet.Memo <> "" Then
                                    ' Like the header, the memo uses the @FooMemo placeholder with
                                    ' a bracketed [Memo] column. Keep both names identical if
                                    ' either is changed.
                                    .Parameters.AddWithValue("@FooMemo", ExpenseLineRet.Memo)
                                    vfields = vfields & ",[Memo]"
                                    vvalues = vvalues & ",@FooMemo"
                                End If

                                If ExpenseLineRet.CustomerRef_ListID <> "" Then
                                    ' The customer reference pair is optional per half, like the
                                    ' other reference pairs.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", ExpenseLineRet.CustomerRef_ListID)
                                    vfields = vfields & ",CustomerRef_ListID"
                                    vvalues = vvalues & ",@CustomerRef_ListID"
                                End If

                                If ExpenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", ExpenseLineRet.CustomerRef_FullName)
                                    vfields = vfields & ",CustomerRef_FullName"
                                    vvalues = vvalues & ",@CustomerRef_FullName"
                                End If

                                ' The class reference pair follows the same empty-means-omitted
                                ' rule.
                                If ExpenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", ExpenseLineRet.ClassRef_ListID)
                                    vfields = vfields & ",ClassRef_ListID"
                                    vvalues = vvalues & ",@ClassRef_ListID"
                                End If

                                If ExpenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", ExpenseLineRet.ClassRef_FullName)
                                    vfields = vfields & ",ClassRef_FullName"
                                    vvalues = vvalues & ",@ClassRef_FullName"
                                End If

                                ' The line's sales tax code pair is stored separately from the
                                ' bill header's own tax code columns.
                                If ExpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ExpenseLineRet.SalesTaxCodeRef_ListID)
                                    vfields = vfields & ",SalesTaxCodeRef_ListID"
                                    vvalues = vvalues & ",@SalesTaxCodeRef_ListID"
                                End If

                                If ExpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ExpenseLineRet.SalesTaxCodeRef_FullName)
                                    vfields = vfields & ",SalesTaxCodeRef_FullName"
                                    vvalues = vvalues & ",@SalesTaxCodeRef_FullName"
                                End If

                                ' BillableStatus is sent as text with no check on its value.
                                If ExpenseLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", ExpenseLineRet.BillableStatus)
                                    vfields = vfields & ",BillableStatus"
                                    vvalues = vvalues & ",@BillableStatus"
                                End If

                                ' The sales rep reference pair is optional and copied as text.
                                If ExpenseLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", ExpenseLineRet.SalesRepRef_ListID)
                                    vfields = vfields & ",SalesRepRef_ListID"
                                    vvalues = vvalues & ",@SalesRepRef_ListID"
                                End If

                                If ExpenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", ExpenseLineRet.SalesRepRef_FullName)
                                    vfields = vfields & ",SalesRepRef_FullName"
                                    vvalues = vvalues & ",@SalesRepRef_FullName"
                                End If

                                ' The fifteen custom fields are each inserted only when non-empty.
                                ' A line that carries only CustomField3 produces a column list
                                ' naming just CustomField3 among the custom fields.
                                If ExpenseLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", ExpenseLineRet.CustomField1)
                                    vfields = vfields & ",CustomField1"
                                    vvalues = vvalues & ",@CustomField1"
                                End If

                                If ExpenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", ExpenseLineRet.CustomField2)
                                    vfields = vfields & ",CustomField2"
                                    vvalues = vvalues & ",@CustomField2"
                                End If

                                If ExpenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", ExpenseLineRet.CustomField3)
                                    vfields = vfields & ",CustomField3"
                                    vvalues = vvalues & ",@CustomField3"
                                End If

                                If ExpenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", ExpenseLineRet.CustomField4)
                                    vfields = vfields & ",CustomField4"
                                    vvalues = vvalues & ",@CustomField4"
                                End If

                                If ExpenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", ExpenseLineRet.CustomField5)
                                    vfields = vfields & ",CustomField5"
                                    vvalues = vvalues & ",@CustomField5"
                                End If

                                ' The custom fields are stored as text whatever their content, so
                                ' numbers or dates held in them are not parsed.
                                If ExpenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", ExpenseLineRet.CustomField6)
                                    vfields = vfields & ",CustomField6"
                                    vvalues = vvalues & ",@CustomField6"
                                End If

                                If ExpenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", ExpenseLineRet.CustomField7)
                                    vfields = vfields & ",CustomField7"
                                    vvalues = vvalues & ",@CustomField7"
                                End If

                                If ExpenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", ExpenseLineRet.CustomField8)
                                    vfields = vfields & ",CustomField8"
                                    vvalues = vvalues & ",@CustomField8"
                                End If

                                If ExpenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", ExpenseLineRet.CustomField9)
                                    vfields = vfields & ",CustomField9"
                                    vvalues = vvalues & ",@CustomField9"
                                End If

                                ' Fields ten through fifteen follow the same pattern. Adding a
                                ' sixteenth needs a new column name and placeholder appended
                                ' together.
                                If ExpenseLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", ExpenseLineRet.CustomField10)
                                    vfields = vfields & ",CustomField10"
                                    vvalues = vvalues & ",@CustomField10"
                                End If

                                If ExpenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", ExpenseLineRet.CustomField11)
                                    vfields = vfields & ",CustomField11"
                                    vvalues = vvalues & ",@CustomField11"
                                End If

                                If ExpenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", ExpenseLineRet.CustomField12)
                                    vfields = vfields & ",CustomField12"
                                    vvalues = vvalues & ",@CustomField12"
                                End If

                                If ExpenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", ExpenseLineRet.CustomField13)
                                    vfields = vfields & ",CustomField13"
                                    vvalues = vvalues & ",@CustomField13"
                                End If

                                If ExpenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", ExpenseLineRet.CustomField14)
                                    vfields = vfields & ",CustomField14"
                                    vvalues = vvalues & ",@CustomField14"
                                End If

                                If ExpenseLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", ExpenseLineRet.CustomField15)
                                    vfields = vfields & ",CustomField15"
                                    vvalues = vvalues & ",@CustomField15"
                                End If


                                If ExpenseLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied unchanged when present and omitted
                                    ' when empty.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ExpenseLineRet.PARENT_IDKEY)
                                    vfields = vfields & ",PARENT_IDKEY"
                                    vvalues = vvalues & ",@PARENT_IDKEY"
                                End If

                                'add next sequence number
                                If CStr(ExpenseLineRet.SeqNum) <> "" Then
                                    ' SeqNum goes through CStr and then Integer.Parse. A
                                    ' non-integer throws and only this expense line is lost.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(ExpenseLineRet.SeqNum))
                                    vfields = vfields & ",SeqNum"
                                    vvalues = vvalues & ",@SeqNum"
                                End If

                                ' TrimStart removes the leading comma when TxnLineID was empty. A
                                ' line with no fields at all yields an empty column list, which
                                ' SQL Server rejects, and the Catch records it.
                                query = query & vfields.TrimStart(","c) & " ) " & "VALUES ( " & vvalues.TrimStart(","c) & " )"

                                'execute insert
                                .Connection = oConnSQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = query
                            End With
                            ' Each expense line commits on its own, so rows written before a later
                            ' failure stay in the table.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' The failure is logged and reported under the expense line's
                            ' TxnLineID with the name ExpenseLineRet.
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnLineID:" & ExpenseLineRet.TxnLineID & ". " & query & " " & ex.Message, gMyName, False)
                            'add sql error
                            NewError("ExpenseLineRet", "Populating Sql Server db", ex.Message, ExpenseLineRet.TxnLineID, Nothing)
                        End Try

                    Next
                Else
                    DeleteChildRecordFromDB("expenselineret", oBill.TxnID)
                End If
            Next

            'end expenselineRet header table
            'start itemlineRet header table
            For Each oBill In _billList
                ' Same pattern as the other passes: bills with item lines are checked for cancel
                ' and get a delete followed by inserts. Bills without item lines get only the
                ' delete in the Else branch, and no cancel check.
                If oBill.itemLineRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'first delete all children data from last time
                    DeleteChildRecordFromDB("itemlineret", oBill.TxnID)

                    ' The status text is raised once per bill that has item lines.
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                    ' The counters restart for each bill, so progress shows the position within
                    ' the current bill's item lines only.
                    Dim vrecGlob As Long = 0
                    Dim vrecCount As Long = oBill.itemLineRetList.Count

                    ' One Try per item line. A bad quantity or cost on one line skips only that
                    ' line.
                    For Each ItemLineRet As ItemLineRet In oBill.itemLineRetList

                        Try
                            'update status
                            vrecGlob = vrecGlob + 1
                            'update status about number of records
                            RaiseEvent RecordEvent(vrecGlob, vrecCount)

                            vfields = ""
                            vvalues = ""
                            query = "INSERT INTO itemlineret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                'create standard fields as parameters

                                If ItemLineRet.TxnLineID <> "" Then
                                    ' The line's own TxnLineID comes first without a comma. If it
                                    ' is absent, TrimStart at assembly removes the comma in front
                                    ' of the next column.
                                    .Parameters.AddWithValue("@TxnLineID", ItemLineRet.TxnLineID)
                                    vfields = vfields & "TxnLineID"
                                    vvalues = vvalues & "@TxnLineID"
                                End If

                                If ItemLineRet.ItemRef_ListID <> "" Then
                                    ' The item reference halves are independent, and a line with
                                    ' only a FullName inserts no ListID.
                                    .Parameters.AddWithValue("@ItemRef_ListID", ItemLineRet.ItemRef_ListID)
                                    vfields = vfields & ",ItemRef_ListID"
                                    vvalues = vvalues & ",@ItemRef_ListID"
                                End If

                                If ItemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", ItemLineRet.ItemRef_FullName)
                                    vfields = vfields & ",ItemRef_FullName"
                                    vvalues = vvalues & ",@ItemRef_FullName"
                                End If

                                If ItemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", ItemLineRet.SalesRepRef_ListID)
                                    vfields = vfields & ",SalesRepRef_ListID"
                                    vvalues = vvalues & ",@SalesRepRef_ListID"
                                End If

                                If ItemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", ItemLineRet.SalesRepRef_FullName)
                                    vfields = vfields & ",SalesRepRef_FullName"
                                    vvalues = vvalues & ",@SalesRepRef_FullName"
                                End If

                                If ItemLineRet.InvSiteRef_ListID <> "" Then
                                    ' The inventory site and site location pairs are each optional
                                    ' per half and copied as text.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", ItemLineRet.InvSiteRef_ListID)
                                    vfields = vfields & ",InvSiteRef_ListID"
                                    vvalues = vvalues & ",@InvSiteRef_ListID"
                                End If

                                If ItemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", ItemLineRet.InvSiteRef_FullName)
                                    vfields = vfields & ",InvSiteRef_FullName"
                                    vvalues = vvalues & ",@InvSiteRef_FullName"
                                End If

                                If ItemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", ItemLineRet.InvSiteLocRef_ListID)
                                    vfields = vfields & ",InvSiteLocRef_ListID"
                                    vvalues = vvalues & ",@InvSiteLocRef_ListID"
                                End If

                                If ItemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", ItemLineRet.InvSiteLocRef_FullName)
                                    vfields = vfields & ",InvSiteLocRef_FullName"
                                    vvalues = vvalues & ",@InvSiteLocRef_FullName"
                                End If

                                If ItemLineRet.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are kept as text, so values with
                                    ' leading zeros or letters are stored unchanged.
                                    .Parameters.AddWithValue("@SerialNumber", ItemLineRet.SerialNumber)
                                    vfields = vfields & ",SerialNumber"
                                    vvalues = vvalues & ",@SerialNumber"
                                End If

                                If ItemLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", ItemLineRet.LotNumber)
                                    vfields = vfields & ",LotNumber"
                                    vvalues = vvalues & ",@LotNumber"
                                End If

                                If ItemLineRet.Desc <> "" Then
                                    ' [Desc] is bracketed because DESC is a reserved word in
                                    ' T-SQL. The placeholder is named @FooDesc, and the text and
                                    ' AddWithValue must use the same name.
                                    .Parameters.AddWithValue("@FooDesc", ItemLineRet.Desc)
                                    vfields = vfields & ",[Desc]"
                                    vvalues = vvalues & ",@FooDesc"
                                End If


                                If ItemLineRet.Quantity <> "" Then
                                    ' Quantity is parsed as a Decimal with the invariant culture, so
                                    ' fractional quantities are kept.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ItemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    vfields = vfields & ",Quantity"
                                    vvalues = vvalues & ",@Quantity"
                                End If

                                ' UnitOfMeasure is copied as text. No conversion of Quantity
                                ' between units happens here.
                                If ItemLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", ItemLineRet.UnitOfMeasure)
                                    vfields = vfields & ",UnitOfMeasure"
                                    vvalues = vvalues & ",@UnitOfMeasure"
                                End If

                                If ItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", ItemLineRet.OverrideUOMSetRef_ListID)
                                    vfields = vfields & ",OverrideUOMSetRef_ListID"
                                    vvalues = vvalues & ",@OverrideUOMSetRef_ListID"
                                End If

                                If ItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", ItemLineRet.OverrideUOMSetRef_FullName)
                                    vfields = vfields & ",OverrideUOMSetRef_FullName"
                                    vvalues = vvalues & ",@OverrideUOMSetRef_FullName"
                                End If

                                If ItemLineRet.Cost <> "" Then
                                    ' Cost uses the invariant Decimal parse: "3.125" keeps all
                                    ' three decimal places in the parameter.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(ItemLineRet.Cost, Globalization.CultureInfo.InvariantCulture))
                                    vfields = vfields & ",Cost"
                                    vvalues = vvalues & ",@Cost"
                                End If

                                If ItemLineRet.Amount <> "" Then
                                    ' Amount uses the same parse, so "1,000.00" becomes 1000
                                    ' because "," is read as a group separator.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ItemLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    vfields = vfields & ",Amount"
                                    vvalues = vvalues & ",@Amount"
                                End If

                                If ItemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", ItemLineRet.CustomerRef_ListID)
                                    vfields = vfields & ",CustomerRef_ListID"
                                    vvalues = vvalues & ",@CustomerRef_ListID"
                                End If

                                If ItemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", ItemLineRet.CustomerRef_FullName)
                                    vfields = vfields & ",CustomerRef_FullName"
                                    vvalues = vvalues & ",@CustomerRef_FullName"
                                End If

                                If ItemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", ItemLineRet.ClassRef_ListID)
                                    vfields = vfields & ",ClassRef_ListID"
                                    vvalues = vvalues & ",@ClassRef_ListID"
                                End If

                                If ItemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", ItemLineRet.ClassRef_FullName)
                                    vfields = vfields & ",ClassRef_FullName"
                                    vvalues = vvalues & ",@ClassRef_FullName"
                                End If

                                If ItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ItemLineRet.SalesTaxCodeRef_ListID)
                                    vfields = vfields & ",SalesTaxCodeRef_ListID"
                                    vvalues = vvalues & ",@SalesTaxCodeRef_ListID"
                                End If

                                If ItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ItemLineRet.SalesTaxCodeRef_FullName)
                                    vfields = vfields & ",SalesTaxCodeRef_FullName"
                                    vvalues = vvalues & ",@SalesTaxCodeRef_FullName"
                                End If

                                If ItemLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", ItemLineRet.BillableStatus)
                                    vfields = vfields & ",BillableStatus"
                                    vvalues = vvalues & ",@BillableStatus"
                                End If

                                If ItemLineRet.LinkedTxnID <> "" Then
                                    ' The linked transaction and line IDs are copied as text, and
                                    ' each is inserted only when present.
                                    .Parameters.AddWithValue("@LinkedTxnID", ItemLineRet.LinkedTxnID)
                                    vfields = vfields & ",LinkedTxnID"
                                    vvalues = vvalues & ",@LinkedTxnID"
                                End If

                                If ItemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", ItemLineRet.LinkedTxnLineID)
                                    vfields = vfields & ",LinkedTxnLineID"
                                    vvalues = vvalues & ",@LinkedTxnLineID"
                                End If

                                ' The item line's custom fields mirror the expense line's: fifteen
                                ' optional text columns, each added only when non-empty.
                                If ItemLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", ItemLineRet.CustomField1)
                                    vfields = vfields & ",CustomField1"
                                    vvalues = vvalues & ",@CustomField1"
                                End If

                                If ItemLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", ItemLineRet.CustomField2)
                                    vfields = vfields & ",CustomField2"
                                    vvalues = vvalues & ",@CustomField2"
                                End If

                                If ItemLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", ItemLineRet.CustomField3)
                                    vfields = vfields & ",CustomField3"
                                    vvalues = vvalues & ",@CustomField3"
                                End If

                                If ItemLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", ItemLineRet.CustomField4)
                                    vfields = vfields & ",CustomField4"
                                    vvalues = vvalues & ",@CustomField4"
                                End If

                                If ItemLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", ItemLineRet.CustomField5)
                                    vfields = vfields & ",CustomField5"
                                    vvalues = vvalues & ",@CustomField5"
                                End If

                                If ItemLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", ItemLineRet.CustomField6)
                                    vfields = vfields & ",CustomField6"
                                    vvalues = vvalues & ",@CustomField6"
                                End If

                                If ItemLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", ItemLineRet.CustomField7)
                                    vfields = vfields & ",CustomField7"
                                    vvalues = vvalues & ",@CustomField7"
                                End If

                                If ItemLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", ItemLineRet.CustomField8)
                                    vfields = vfields & ",CustomField8"
                                    vvalues = vvalues & ",@CustomField8"
                                End If

                                If ItemLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", ItemLineRet.CustomField9)
                                    vfields = vfields & ",CustomField9"
                                    vvalues = vvalues & ",@CustomField9"
                                End If

                                ' The remaining custom fields follow the same pattern, one column
                                ' and one placeholder per field.
                                If ItemLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", ItemLineRet.CustomField10)
                                    vfields = vfields & ",CustomField10"
                                    vvalues = vvalues & ",@CustomField10"
                                End If

                                If ItemLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", ItemLineRet.CustomField11)
                                    vfields = vfields & ",CustomField11"
                                    vvalues = vvalues & ",@CustomField11"
                                End If

                                If ItemLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", ItemLineRet.CustomField12)
                                    vfields = vfields & ",CustomField12"
                                    vvalues = vvalues & ",@CustomField12"
                                End If

                                If ItemLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", ItemLineRet.CustomField13)
                                    vfields = vfields & ",CustomField13"
                                    vvalues = vvalues & ",@CustomField13"
                                End If

                                If ItemLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", ItemLineRet.CustomField14)
                                    vfields = vfields & ",CustomField14"
                                    vvalues = vvalues & ",@CustomField14"
                                End If

                                If ItemLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", ItemLineRet.CustomField15)
                                    vfields = vfields & ",CustomField15"
                                    vvalues = vvalues & ",@CustomField15"
                                End If


                                If ItemLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied unchanged when present and left out
                                    ' of the INSERT when empty.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ItemLineRet.PARENT_IDKEY)
                                    vfields = vfields & ",PARENT_IDKEY"
                                    vvalues = vvalues & ",@PARENT_IDKEY"
                                End If

                                If ItemLineRet.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is written only when the line carries one.
                                    ' The nested lines written in the group pass fill the same
                                    ' column through the same rule.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", ItemLineRet.GroupPARENT_IDKEY)
                                    vfields = vfields & ",GroupPARENT_IDKEY"
                                    vvalues = vvalues & ",@GroupPARENT_IDKEY"
                                End If

                                'add next sequence number
                                If CStr(ItemLineRet.SeqNum) <> "" Then
                                    ' CStr for the test, then Integer.Parse. A SeqNum of "2" is
                                    ' stored as 2, and anything else that is not an integer throws
                                    ' into this line's Catch.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(ItemLineRet.SeqNum))
                                    vfields = vfields & ",SeqNum"
                                    vvalues = vvalues & ",@SeqNum"
                                End If

                                ' Assembled as in the other passes. A leading comma from an empty
                                ' TxnLineID is trimmed away.
                                query = query & vfields.TrimStart(","c) & " ) " & "VALUES ( " & vvalues.TrimStart(","c) & " )"

                                'execute insert
                                .Connection = oConnSQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = query
                            End With
                            ' Runs without a transaction, so each top-level item line stands on
                            ' its own once inserted.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' Reported under the item line's TxnLineID with the name ItemLineRet,
                            ' unlike failures of nested lines in the group pass.
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnLineID:" & ItemLineRet.TxnLineID & ". " & query & " " & ex.Message, gMyName, False)
                            'add sql error
                            NewError("ItemLineRet", "Populating Sql Server db", ex.Message, ItemLineRet.TxnLineID, Nothing)
                        End Try

                    Next
                Else
                    ' This item-line pass runs before the group pass. For any bill, its top-level
                    ' item lines are deleted and rewritten before the group pass touches its
                    ' nested item lines.
                    DeleteChildRecordFromDB("itemlineret", oBill.TxnID)
                End If
            Next

            'end itemlineRet header table
            'start itemGroupLine columns table
            For Each oBill In _billList
                ' Bills with no group lines only get the delete, and the cancel check is skipped
                ' for them.
                If oBill.itemGroupLineRetList.Count > 0 Then
                    ' Cancel is checked only between bills here. Once a bill's group lines start,
                    ' all of its groups and their nested lines are attempted before the next
                    ' check.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'first delete all children data from last time
                    DeleteChildRecordFromDB("itemgrouplineret", oBill.TxnID)

                    ' The status text is raised once per bill that has group lines.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                    ' These counters cover group lines only and restart for each bill.
                    Dim vrecGlob As Long = 0
                    Dim vrecCount As Long = oBill.itemGroupLineRetList.Count

                    ' Each group line, together with all of its nested item lines, shares one Try.
                    ' Any failure in either ends work on this group, and the loop moves on to the
                    ' next group.
                    For Each ItemGroupLineRet As ItemGroupLineRet In oBill.itemGroupLineRetList

                        Try
                            'update status
                            vrecGlob = vrecGlob + 1
                            'update status about number of records
                            RaiseEvent RecordEvent(vrecGlob, vrecCount)

                            ' The lists and query are reset for the group row. The same variables
                            ' are reset again for each nested line further down.
                            vfields = ""
                            vvalues = ""
                            query = "INSERT INTO itemgrouplineret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                'create standard fields as parameters

                                If ItemGroupLineRet.TxnLineID <> "" Then
                                    ' The group's TxnLineID comes first without a comma. This same
                                    ' value is the key for clearing the group's nested item lines.
                                    .Parameters.AddWithValue("@TxnLineID", ItemGroupLineRet.TxnLineID)
                                    vfields = vfields & "TxnLineID"
                                    vvalues = vvalues & "@TxnLineID"
                                End If

                                If ItemGroupLineRet.ItemRef_ListID <> "" Then
                                    ' The group can carry an item reference pair as well as its
                                    ' ItemGroupRef pair. Each half is inserted only when present.
                                    .Parameters.AddWithValue("@ItemRef_ListID", ItemGroupLineRet.ItemRef_ListID)
                                    vfields = vfields & ",ItemRef_ListID"
                                    vvalues = vvalues & ",@ItemRef_ListID"
                                End If

                                If ItemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", ItemGroupLineRet.ItemRef_FullName)
                                    vfields = vfields & ",ItemRef_FullName"
                                    vvalues = vvalues & ",@ItemRef_FullName"
                                End If

                                If ItemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    ' The group reference pair is copied as text, and each half is
                                    ' optional.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", ItemGroupLineRet.ItemGroupRef_ListID)
                                    vfields = vfields & ",ItemGroupRef_ListID"
                                    vvalues = vvalues & ",@ItemGroupRef_ListID"
                                End If

                                If ItemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", ItemGroupLineRet.ItemGroupRef_FullName)
                                    vfields = vfields & ",ItemGroupRef_FullName"
                                    vvalues = vvalues & ",@ItemGroupRef_FullName"
                                End If

                                If ItemGroupLineRet.Desc <> "" Then
                                    ' The same bracketed [Desc] column and @FooDesc placeholder as
                                    ' the item lines use.
                                    .Parameters.AddWithValue("@FooDesc", ItemGroupLineRet.Desc)
                                    vfields = vfields & ",[Desc]"
                                    vvalues = vvalues & ",@FooDesc"
                                End If

                                If ItemGroupLineRet.Quantity <> "" Then
                                    ' Parsed as a Decimal with the invariant culture, and a failure
                                    ' throws into this group's Catch.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ItemGroupLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    vfields = vfields & ",Quantity"
                                    vvalues = vvalues & ",@Quantity"
                                End If

                                If ItemGroupLineRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure for the group is copied as text.
                                    .Parameters.AddWithValue("@UnitOfMeasure", ItemGroupLineRet.UnitOfMeasure)
                                    vfields = vfields & ",UnitOfMeasure"
                                    vvalues = vvalues & ",@UnitOfMeasure"
                                End If

                                If ItemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", ItemGroupLineRet.OverrideUOMSetRef_ListID)
                                    vfields = vfields & ",OverrideUOMSetRef_ListID"
                                    vvalues = vvalues & ",@OverrideUOMSetRef_ListID"
                                End If

                                If ItemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", ItemGroupLineRet.OverrideUOMSetRef_FullName)
                                    vfields = vfields & ",OverrideUOMSetRef_FullName"
                                    vvalues = vvalues & ",@OverrideUOMSetRef_FullName"
                                End If

                                If ItemGroupLineRet.TotalAmount <> "" Then
                                    ' TotalAmount uses the invariant Decimal parse: "480.00" is
                                    ' stored as 480.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(ItemGroupLineRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    vfields = vfields & ",TotalAmount"
                                    vvalues = vvalues & ",@TotalAmount"
                                End If

                                ' Group custom fields follow the fifteen-field pattern, each added
                                ' only when non-empty.
                                If ItemGroupLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", ItemGroupLineRet.CustomField1)
                                    vfields = vfields & ",CustomField1"
                                    vvalues = vvalues & ",@CustomField1"
                                End If

                                If ItemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", ItemGroupLineRet.CustomField2)
                                    vfields = vfields & ",CustomField2"
                                    vvalues = vvalues & ",@CustomField2"
                                End If

                                If ItemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", ItemGroupLineRet.CustomField3)
                                    vfields = vfields & ",CustomField3"
                                    vvalues = vvalues & ",@CustomField3"
                                End If

                                If ItemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", ItemGroupLineRet.CustomField4)
                                    vfields = vfields & ",CustomField4"
                                    vvalues = vvalues & ",@CustomField4"
                                End If

                                If ItemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", ItemGroupLineRet.CustomField5)
                                    vfields = vfields & ",CustomField5"
                                    vvalues = vvalues & ",@CustomField5"
                                End If

                                If ItemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", ItemGroupLineRet.CustomField6)
                                    vfields = vfields & ",CustomField6"
                                    vvalues = vvalues & ",@CustomField6"
                                End If

                                If ItemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", ItemGroupLineRet.CustomField7)
                                    vfields = vfields & ",CustomField7"
                                    vvalues = vvalues & ",@CustomField7"
                                End If

                                If ItemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", ItemGroupLineRet.CustomField8)
                                    vfields = vfields & ",CustomField8"
                                    vvalues = vvalues & ",@CustomField8"
                                End If

                                If ItemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", ItemGroupLineRet.CustomField9)
                                    vfields = vfields & ",CustomField9"
                                    vvalues = vvalues & ",@CustomField9"
                                End If

                                ' Fields ten through fifteen are handled the same way as the first
                                ' nine.
                                If ItemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", ItemGroupLineRet.CustomField10)
                                    vfields = vfields & ",CustomField10"
                                    vvalues = vvalues & ",@CustomField10"
                                End If

                                If ItemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", ItemGroupLineRet.CustomField11)
                                    vfields = vfields & ",CustomField11"
                                    vvalues = vvalues & ",@CustomField11"
                                End If

                                If ItemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", ItemGroupLineRet.CustomField12)
                                    vfields = vfields & ",CustomField12"
                                    vvalues = vvalues & ",@CustomField12"
                                End If

                                If ItemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", ItemGroupLineRet.CustomField13)
                                    vfields = vfields & ",CustomField13"
                                    vvalues = vvalues & ",@CustomField13"
                                End If

                                If ItemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", ItemGroupLineRet.CustomField14)
                                    vfields = vfields & ",CustomField14"
                                    vvalues = vvalues & ",@CustomField14"
                                End If

                                If ItemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", ItemGroupLineRet.CustomField15)
                                    vfields = vfields & ",CustomField15"
                                    vvalues = vvalues & ",@CustomField15"
                                End If

                                If ItemGroupLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied unchanged when present.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ItemGroupLineRet.PARENT_IDKEY)
                                    vfields = vfields & ",PARENT_IDKEY"
                                    vvalues = vvalues & ",@PARENT_IDKEY"
                                End If

                                'add next sequence number
                                If CStr(ItemGroupLineRet.SeqNum) <> "" Then
                                    ' An integer-only parse of SeqNum. A failure here throws
                                    ' before the group row is inserted, so none of this group's
                                    ' rows are written.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(ItemGroupLineRet.SeqNum))
                                    vfields = vfields & ",SeqNum"
                                    vvalues = vvalues & ",@SeqNum"
                                End If

                                ' Assembled as in every other pass, with the leading comma
                                ' trimmed.
                                query = query & vfields.TrimStart(","c) & " ) " & "VALUES ( " & vvalues.TrimStart(","c) & " )"

                                'execute insert
                                .Connection = oConnSQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = query
                            End With
                            ' The group row is written before any of its nested item lines. If a
                            ' nested insert fails afterwards, this row stays in itemgrouplineret,
                            ' and the nested delete and the nested lines inserted before the
                            ' failure are rolled back.
                            commandSQL.ExecuteNonQuery()

                            'for the itemgrouplineret list, we have to go trough the itemlineRet list

                            ExecSQLServerTxnText("BEGIN TRANSACTION")
                            DeleteChildRecordFromDB("itemlineret", ItemGroupLineRet.TxnLineID)
                            ' Just before this loop, the nested item lines are cleared using the
                            ' group line's TxnLineID as the key, not the bill's TxnID. Each nested
                            ' insert runs inside the group's Try block, so the first failure skips
                            ' the remaining nested lines of this group, and the transaction begun
                            ' before the delete is rolled back. That failure is logged and
                            ' reported under the group's TxnLineID and the name ItemGroupLine, not
                            ' ItemLineRet. No RecordEvent is raised in this loop, so progress only
                            ' ever counts group lines.
                            For Each ItemLineRet As ItemLineRet In ItemGroupLineRet.itemLineRetList


                                ' Resetting here keeps the group row's columns out of the first
                                ' nested INSERT.
                                vfields = ""
                                vvalues = ""
                                query = "INSERT INTO itemlineret ( "
                                ' A new command is created for each nested line, and each one runs
                                ' on oConnSQL like every other statement in this method.
                                commandSQL = New SqlClient.SqlCommand
                                With commandSQL
                                    .Parameters.Clear()

                                    'create standard fields as parameters

                                    If ItemLineRet.TxnLineID <> "" Then
                                        ' The nested line's TxnLineID comes first with no comma.
                                        ' It is the line's own ID, not the group's.
                                        .Parameters.AddWithValue("@TxnLineID", ItemLineRet.TxnLineID)
                                        vfields = vfields & "TxnLineID"
                                        vvalues = vvalues & "@TxnLineID"
                                    End If

                                    If ItemLineRet.ItemRef_ListID <> "" Then
                                        ' The item reference halves are optional and independent,
                                        ' as for top-level item lines.
                                        .Parameters.AddWithValue("@ItemRef_ListID", ItemLineRet.ItemRef_ListID)
                                        vfields = vfields & ",ItemRef_ListID"
                                        vvalues = vvalues & ",@ItemRef_ListID"
                                    End If

                                    If ItemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", ItemLineRet.ItemRef_FullName)
                                        vfields = vfields & ",ItemRef_FullName"
                                        vvalues = vvalues & ",@ItemRef_FullName"
                                    End If

                                    If ItemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", ItemLineRet.SalesRepRef_ListID)
                                        vfields = vfields & ",SalesRepRef_ListID"
                                        vvalues = vvalues & ",@SalesRepRef_ListID"
                                    End If

                                    If ItemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", ItemLineRet.SalesRepRef_FullName)
                                        vfields = vfields & ",SalesRepRef_FullName"
                                        vvalues = vvalues & ",@SalesRepRef_FullName"
                                    End If

                                    If ItemLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", ItemLineRet.InvSiteRef_ListID)
                                        vfields = vfields & ",InvSiteRef_ListID"
                                        vvalues = vvalues & ",@InvSiteRef_ListID"
                                    End If

                                    If ItemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", ItemLineRet.InvSiteRef_FullName)
                                        vfields = vfields & ",InvSiteRef_FullName"
                                        vvalues = vvalues & ",@InvSiteRef_FullName"
                                    End If

                                    If ItemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", ItemLineRet.InvSiteLocRef_ListID)
                                        vfields = vfields & ",InvSiteLocRef_ListID"
                                        vvalues = vvalues & ",@InvSiteLocRef_ListID"
                                    End If

                                    If ItemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", ItemLineRet.InvSiteLocRef_FullName)
                                        vfields = vfields & ",InvSiteLocRef_FullName"
                                        vvalues = vvalues & ",@InvSiteLocRef_FullName"
                                    End If

                                    If ItemLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", ItemLineRet.SerialNumber)
                                        vfields = vfields & ",SerialNumber"
                                        vvalues = vvalues & ",@SerialNumber"
                                    End If

                                    If ItemLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", ItemLineRet.LotNumber)
                                        vfields = vfields & ",LotNumber"
                                        vvalues = vvalues & ",@LotNumber"
                                    End If

                                    If ItemLineRet.Desc <> "" Then
                                        ' The same bracketed [Desc] column and @FooDesc
                                        ' placeholder as elsewhere.
                                        .Parameters.AddWithValue("@FooDesc", ItemLineRet.Desc)
                                        vfields = vfields & ",[Desc]"
                                        vvalues = vvalues & ",@FooDesc"
                                    End If


                                    If ItemLineRet.Quantity <> "" Then
                                        ' An invariant-culture Decimal parse. A failure here ends
                                        ' this group's remaining nested inserts.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ItemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        vfields = vfields & ",Quantity"
                                        vvalues = vvalues & ",@Quantity"
                                    End If

                                    If ItemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", ItemLineRet.UnitOfMeasure)
                                        vfields = vfields & ",UnitOfMeasure"
                                        vvalues = vvalues & ",@UnitOfMeasure"
                                    End If

                                    If ItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", ItemLineRet.OverrideUOMSetRef_ListID)
                                        vfields = vfields & ",OverrideUOMSetRef_ListID"
                                        vvalues = vvalues & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If ItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", ItemLineRet.OverrideUOMSetRef_FullName)
                                        vfields = vfields & ",OverrideUOMSetRef_FullName"
                                        vvalues = vvalues & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If ItemLineRet.Cost <> "" Then
                                        ' Cost uses the invariant Decimal parse. A bad value ends
                                        ' this group's nested inserts.
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(ItemLineRet.Cost, Globalization.CultureInfo.InvariantCulture))
                                        vfields = vfields & ",Cost"
                                        vvalues = vvalues & ",@Cost"
                                    End If

                                    If ItemLineRet.Amount <> "" Then
                                        ' Amount uses the same parse, so "12.5" is stored as 12.5.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ItemLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        vfields = vfields & ",Amount"
                                        vvalues = vvalues & ",@Amount"
                                    End If

                                    If ItemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", ItemLineRet.CustomerRef_ListID)
                                        vfields = vfields & ",CustomerRef_ListID"
                                        vvalues = vvalues & ",@CustomerRef_ListID"
                                    End If

                                    If ItemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", ItemLineRet.CustomerRef_FullName)
                                        vfields = vfields & ",CustomerRef_FullName"
                                        vvalues = vvalues & ",@CustomerRef_FullName"
                                    End If

                                    If ItemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", ItemLineRet.ClassRef_ListID)
                                        vfields = vfields & ",ClassRef_ListID"
                                        vvalues = vvalues & ",@ClassRef_ListID"
                                    End If

                                    If ItemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", ItemLineRet.ClassRef_FullName)
                                        vfields = vfields & ",ClassRef_FullName"
                                        vvalues = vvalues & ",@ClassRef_FullName"
                                    End If

                                    If ItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ItemLineRet.SalesTaxCodeRef_ListID)
                                        vfields = vfields & ",SalesTaxCodeRef_ListID"
                                        vvalues = vvalues & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If ItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ItemLineRet.SalesTaxCodeRef_FullName)
                                        vfields = vfields & ",SalesTaxCodeRef_FullName"
                                        vvalues = vvalues & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If ItemLineRet.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", ItemLineRet.BillableStatus)
                                        vfields = vfields & ",BillableStatus"
                                        vvalues = vvalues & ",@BillableStatus"
                                    End If

                                    If ItemLineRet.LinkedTxnID <> "" Then
                                        ' The linked transaction IDs are copied as text when
                                        ' present.
                                        .Parameters.AddWithValue("@LinkedTxnID", ItemLineRet.LinkedTxnID)
                                        vfields = vfields & ",LinkedTxnID"
                                        vvalues = vvalues & ",@LinkedTxnID"
                                    End If

                                    If ItemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", ItemLineRet.LinkedTxnLineID)
                                        vfields = vfields & ",LinkedTxnLineID"
                                        vvalues = vvalues & ",@LinkedTxnLineID"
                                    End If

                                    ' The fifteen custom fields are optional, as for top-level
                                    ' item lines.
                                    If ItemLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", ItemLineRet.CustomField1)
                                        vfields = vfields & ",CustomField1"
                                        vvalues = vvalues & ",@CustomField1"
                                    End If

                                    If ItemLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", ItemLineRet.CustomField2)
                                        vfields = vfields & ",CustomField2"
                                        vvalues = vvalues & ",@CustomField2"
                                    End If

                                    If ItemLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", ItemLineRet.CustomField3)
                                        vfields = vfields & ",CustomField3"
                                        vvalues = vvalues & ",@CustomField3"
                                    End If

                                    If ItemLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", ItemLineRet.CustomField4)
                                        vfields = vfields & ",CustomField4"
                                        vvalues = vvalues & ",@CustomField4"
                                    End If

                                    If ItemLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", ItemLineRet.CustomField5)
                                        vfields = vfields & ",CustomField5"
                                        vvalues = vvalues & ",@CustomField5"
                                    End If

                                    If ItemLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", ItemLineRet.CustomField6)
                                        vfields = vfields & ",CustomField6"
                                        vvalues = vvalues & ",@CustomField6"
                                    End If

                                    If ItemLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", ItemLineRet.CustomField7)
                                        vfields = vfields & ",CustomField7"
                                        vvalues = vvalues & ",@CustomField7"
                                    End If

                                    If ItemLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", ItemLineRet.CustomField8)
                                        vfields = vfields & ",CustomField8"
                                        vvalues = vvalues & ",@CustomField8"
                                    End If

                                    If ItemLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", ItemLineRet.CustomField9)
                                        vfields = vfields & ",CustomField9"
                                        vvalues = vvalues & ",@CustomField9"
                                    End If

                                    If ItemLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", ItemLineRet.CustomField10)
                                        vfields = vfields & ",CustomField10"
                                        vvalues = vvalues & ",@CustomField10"
                                    End If

                                    If ItemLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", ItemLineRet.CustomField11)
                                        vfields = vfields & ",CustomField11"
                                        vvalues = vvalues & ",@CustomField11"
                                    End If

                                    If ItemLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", ItemLineRet.CustomField12)
                                        vfields = vfields & ",CustomField12"
                                        vvalues = vvalues & ",@CustomField12"
                                    End If

                                    If ItemLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", ItemLineRet.CustomField13)
                                        vfields = vfields & ",CustomField13"
                                        vvalues = vvalues & ",@CustomField13"
                                    End If

                                    If ItemLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", ItemLineRet.CustomField14)
                                        vfields = vfields & ",CustomField14"
                                        vvalues = vvalues & ",@CustomField14"
                                    End If

                                    If ItemLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", ItemLineRet.CustomField15)
                                        vfields = vfields & ",CustomField15"
                                        vvalues = vvalues & ",@CustomField15"
                                    End If


                                    If ItemLineRet.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY is copied unchanged when present.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", ItemLineRet.PARENT_IDKEY)
                                        vfields = vfields & ",PARENT_IDKEY"
                                        vvalues = vvalues & ",@PARENT_IDKEY"
                                    End If

                                    If ItemLineRet.GroupPARENT_IDKEY <> "" Then
                                        ' GroupPARENT_IDKEY is written only when the nested line
                                        ' carries one. It is not filled in from the enclosing
                                        ' group's fields here.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", ItemLineRet.GroupPARENT_IDKEY)
                                        vfields = vfields & ",GroupPARENT_IDKEY"
                                        vvalues = vvalues & ",@GroupPARENT_IDKEY"
                                    End If

                                    'add next sequence number
                                    If CStr(ItemLineRet.SeqNum) <> "" Then
                                        ' An integer-only SeqNum parse. A failure throws to the
                                        ' group's Catch and the nested work is rolled back.
                                        .Parameters.AddWithValue("@SeqNum", Integer.Parse(ItemLineRet.SeqNum))
                                        vfields = vfields & ",SeqNum"
                                        vvalues = vvalues & ",@SeqNum"
                                    End If

                                    ' Assembled like every other insert. An empty TxnLineID leaves
                                    ' a comma that TrimStart removes.
                                    query = query & vfields.TrimStart(","c) & " ) " & "VALUES ( " & vvalues.TrimStart(","c) & " )"

                                    'execute insert
                                    .Connection = oConnSQL
                                    .CommandType = Data.CommandType.Text
                                    .CommandText = query
                                End With
                                commandSQL.ExecuteNonQuery()
                            Next
                            ' Reached only after every nested insert has succeeded. A group with
                            ' no nested lines still begins, runs the delete and commits.
                            ExecSQLServerTxnText("COMMIT TRANSACTION")

                        Catch ex As Exception
                            ' The query logged here is whichever statement was built last. That
                            ' may be the group insert or one of the nested item-line inserts.
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            RollbackSQLServerTxn()
                            ' The failure is logged under the group's TxnLineID, and the loop
                            ' continues with the bill's next group line.
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnLineID:" & ItemGroupLineRet.TxnLineID & ". " & query & " " & ex.Message, gMyName, False)
                            'add sql error
                            NewError("ItemGroupLine", "Populating Sql Server db", ex.Message, ItemGroupLineRet.TxnLineID, Nothing)
                        End Try

                    Next
                Else
                    ' A bill with no group lines has its old group rows removed by its TxnID. That
                    ' delete does not reach nested item lines, which are cleared by group
                    ' TxnLineID.
                    DeleteChildRecordFromDB("itemgrouplineret", oBill.TxnID)
                End If
            Next

        End If

        'end itemGroupLine columns table
    End Sub

#End Region

End Class
