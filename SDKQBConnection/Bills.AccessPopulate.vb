Imports System.Data.OleDb

Partial Public Class Bills

#Region "Populating DB"
    ''' <summary>
    ''' Writes each bill to the bill table, updating when a row with its TxnID exists and inserting
    ''' otherwise. When sub-table population is on, it then rewrites linked transactions, expense
    ''' lines, item lines and item group lines, one pass per table. Errors are logged per record and
    ''' do not stop the run; cancellation stops it at the next check.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _billList As List(Of Bill))
        ' Copies a batch of bills, and optionally their child lines, into Access tables over the
        ' shared oConnAccess connection. The first loop gives each bill one statement: a COUNT on
        ' TxnID chooses UPDATE or INSERT, and both are assembled field by field from the non-empty
        ' values, with parameters added in the same order as their placeholders. When
        ' gSupportSubTablesPopulate is True, four loops follow in a fixed order: linkedtxnret,
        ' expenselineret, itemlineret, then itemgrouplineret with nested item lines. Each loop
        ' calls DeleteChildRecordFromDB for a bill and then inserts that bill's current rows.
        ' Progress goes out through StatusEvent and RecordEvent, gCancel is polled between bills,
        ' and counts accumulate in gRecordSent, gRowsUpdated and gRowsAdded.
        Dim SQLcmd As String = ""
        ' SQLcmddetail holds the statement being assembled. Every header, child and nested
        ' statement reuses it, and each Catch writes its current text to the log. The log
        ' therefore shows the statement only as far as it had been built when the failure came.
        Dim SQLcmddetail As String = ""
        ' SQLcmdfld and SQLcmdval grow in step for every INSERT: one collects column names and the
        ' other the matching placeholders. They are emptied before each INSERT is built. The
        ' UPDATE path does not use them.
        Dim SQLcmdfld As String = ""
        Dim SQLcmdval As String = ""
        ' Declared as Object so the ExecuteScalar result can be compared with > 0 without a cast.
        Dim iCount As Object = 0

        ' Each bill has its own Try, so a failing bill is logged and the remaining bills are still
        ' written.
        For Each tmpBill In _billList
            ' One Try covers the progress events, the cancel check, the existence query and the
            ' chosen statement. An exception at any of these steps is handled for this bill alone
            ' by the Catch at the end of the loop body.
            Try
                ' The same status text is raised once for every bill, so a listener sees one call
                ' per bill, not one per run.
                RaiseEvent StatusEvent("Sending to database: Bill")
                ' The counter advances before the cancel check, so a bill stopped by cancellation
                ' is still counted as sent.
                gRecordSent += 1
                ' gRecordSent is not reset in this method, so numbering continues from its value
                ' on entry. With 10 already counted and three bills, listeners receive 11, 12 and
                ' 13 against gtotalRecord.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Exit Sub leaves the whole method. Bills already written stay in the database,
                ' and none of the child-table passes run.
                If gCancel Then
                    ' Listeners get CancelEvent before the method returns. gCancel is only read
                    ' here, not cleared.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The existence check runs only when user data fields are supported, gAppendData
                ' is empty or a refresh is writing. Otherwise no lookup runs, and the branch below
                ' uses whatever iCount already holds: 0 from its declaration, or the count from an
                ' earlier bill.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) always returns one number, so a TxnID with no row gives 0 and leads
                    ' to the INSERT branch.
                    SQLcmd = "SELECT COUNT(*) FROM bill WHERE TxnID = @TxnID"
                    ' The command runs on the shared oConnAccess, which must already be open.
                    ' ADO.NET throws on a closed connection, and the Catch treats that as a
                    ' failure for this bill.
                    commandAccess = New OleDbCommand(SQLcmd, oConnAccess)
                    ' If() turns a Nothing TxnID into "", so the parameter always carries a value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(tmpBill.TxnID, ""))
                    ' The count arrives as an Object and is compared with 0 late-bound. A TxnID
                    ' stored twice gives 2, which still takes the UPDATE branch, and that UPDATE's
                    ' WHERE clause then matches both rows.
                    iCount = commandAccess.ExecuteScalar
                    ' The count command is released here. commandAccess is given a fresh command
                    ' in whichever branch follows.
                    commandAccess.Dispose()
                End If

                'should have existing TxnID, we assume that is the case
                If iCount > 0 Then
                    ' The keyword is spelled "Set " in this exact case and spacing because the
                    ' Replace near the end of this branch searches for "Set ,". Changing either
                    ' spelling stops that Replace from matching.
                    SQLcmddetail = "UPDATE bill Set "
                    ' Parameters are converted to typed .NET values before they are added, so
                    ' AddWithValue passes dates, decimals and booleans to Access as those types
                    ' rather than as text.
                    commandAccess = New OleDbCommand
                    ' Each block below adds its parameter and its SQL fragment together. OLE DB
                    ' binds parameters by position, not by name. A block that adds one without the
                    ' other would shift every later value into the wrong column.
                    With commandAccess
                        .Parameters.Clear() 'remove previous assigned parameters values

                        ' VB compares Nothing equal to "", so a field that is Nothing or empty is
                        ' left out of the SET list. An empty value from the source keeps what the
                        ' row already holds and does not blank it.
                        If tmpBill.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. An unparseable
                            ' string throws, and the Catch below logs it for this bill before the
                            ' loop moves to the next one.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tmpBill.TimeCreated))
                            ' TimeCreated is the only SET fragment without a leading comma. Every
                            ' later fragment starts with one and relies on a fragment having been
                            ' written before it.
                            SQLcmddetail = SQLcmddetail & "TimeCreated =@TimeCreated"
                        End If

                        ' With TimeCreated empty, this becomes the first fragment and the text
                        ' reads "UPDATE bill Set ,TimeModified=@TimeModified". The stray comma is
                        ' removed later by the Replace on "Set ,".
                        If tmpBill.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tmpBill.TimeModified))
                            SQLcmddetail = SQLcmddetail & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is stored as the text received, with no conversion, so any
                        ' value passes through unchanged.
                        If tmpBill.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tmpBill.EditSequence)
                            SQLcmddetail = SQLcmddetail & ",EditSequence=@EditSequence"
                        End If

                        If tmpBill.TxnNumber <> "" Then
                            ' Int32.Parse throws on anything but an integer, and on values beyond
                            ' 2147483647. The bill is then skipped through the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(tmpBill.TxnNumber))
                            SQLcmddetail = SQLcmddetail & ",TxnNumber=@TxnNumber"
                        End If

                        ' Each half of a reference pair is written on its own. A source with a
                        ' ListID but no FullName updates only VendorRef_ListID and leaves the
                        ' stored VendorRef_FullName as it was.
                        If tmpBill.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", tmpBill.VendorRef_ListID)
                            SQLcmddetail = SQLcmddetail & ",VendorRef_ListID=@VendorRef_ListID"
                        End If

                        If tmpBill.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", tmpBill.VendorRef_FullName)
                            SQLcmddetail = SQLcmddetail & ",VendorRef_FullName=@VendorRef_FullName"
                        End If

                        ' Address lines follow the same rule. If the source address shrinks from
                        ' three lines to two, Addr3 is empty, its fragment is skipped, and the row
                        ' keeps its old third line.
                        If tmpBill.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", tmpBill.VendorAddress_Addr1)
                            SQLcmddetail = SQLcmddetail & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        End If

                        If tmpBill.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", tmpBill.VendorAddress_Addr2)
                            SQLcmddetail = SQLcmddetail & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        End If

                        If tmpBill.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", tmpBill.VendorAddress_Addr3)
                            SQLcmddetail = SQLcmddetail & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        End If

                        If tmpBill.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", tmpBill.VendorAddress_Addr4)
                            SQLcmddetail = SQLcmddetail & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        End If

                        If tmpBill.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", tmpBill.VendorAddress_Addr5)
                            SQLcmddetail = SQLcmddetail & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        End If

                        If tmpBill.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", tmpBill.VendorAddress_City)
                            SQLcmddetail = SQLcmddetail & ",VendorAddress_City=@VendorAddress_City"
                        End If

                        If tmpBill.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", tmpBill.VendorAddress_State)
                            SQLcmddetail = SQLcmddetail & ",VendorAddress_State=@VendorAddress_State"
                        End If

                        If tmpBill.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", tmpBill.VendorAddress_PostalCode)
                            SQLcmddetail = SQLcmddetail & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        End If

                        If tmpBill.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", tmpBill.VendorAddress_Country)
                            SQLcmddetail = SQLcmddetail & ",VendorAddress_Country=@VendorAddress_Country"
                        End If

                        If tmpBill.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", tmpBill.VendorAddress_Note)
                            SQLcmddetail = SQLcmddetail & ",VendorAddress_Note=@VendorAddress_Note"
                        End If

                        ' The APAccountRef pair is written as text, under the same independent
                        ' ListID and FullName rule as the vendor pair.
                        If tmpBill.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", tmpBill.APAccountRef_ListID)
                            SQLcmddetail = SQLcmddetail & ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If

                        If tmpBill.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", tmpBill.APAccountRef_FullName)
                            SQLcmddetail = SQLcmddetail & ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If

                        ' Dates are read with the machine's current culture, while the amounts
                        ' below use the invariant culture. A date string whose day and month could
                        ' be swapped may therefore be stored differently on machines with
                        ' different regional settings.
                        If tmpBill.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(tmpBill.TxnDate))
                            SQLcmddetail = SQLcmddetail & ",TxnDate=@TxnDate"
                        End If

                        ' No statement has run yet while parameters are being added. A parse
                        ' failure on this or any other field leaves the bill row untouched rather
                        ' than partly updated.
                        If tmpBill.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(tmpBill.DueDate))
                            SQLcmddetail = SQLcmddetail & ",DueDate=@DueDate"
                        End If

                        If tmpBill.AmountDue <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so "12.50" gives 12.5
                            ' whatever the machine's regional settings.
                            .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(tmpBill.AmountDue, Globalization.CultureInfo.InvariantCulture))
                            SQLcmddetail = SQLcmddetail & ",AmountDue=@AmountDue"
                        End If

                        ' CurrencyRef values are plain text. Only the numeric ExchangeRate beside
                        ' them is converted.
                        If tmpBill.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", tmpBill.CurrencyRef_ListID)
                            SQLcmddetail = SQLcmddetail & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If tmpBill.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", tmpBill.CurrencyRef_FullName)
                            SQLcmddetail = SQLcmddetail & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' Under the invariant culture a comma is a thousands separator, so "1,5"
                        ' parses as 15 rather than 1.5. "1E3" throws because exponents are not
                        ' accepted.
                        If tmpBill.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(tmpBill.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            SQLcmddetail = SQLcmddetail & ",ExchangeRate=@ExchangeRate"
                        End If

                        If tmpBill.ClearExpenseLines <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' case. "1" or "0" throws, and the bill is skipped.
                            .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(tmpBill.ClearExpenseLines))
                            SQLcmddetail = SQLcmddetail & ",ClearExpenseLines=@ClearExpenseLines"
                        End If

                        ' ClearItemLines accepts the same text as ClearExpenseLines, and the
                        ' column receives a .NET Boolean.
                        If tmpBill.ClearItemLines <> "" Then
                            .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(tmpBill.ClearItemLines))
                            SQLcmddetail = SQLcmddetail & ",ClearItemLines=@ClearItemLines"
                        End If

                        ' AmountDueInHomeCurrency is converted like AmountDue. Trailing signs are
                        ' accepted, so "5-" is stored as -5.
                        If tmpBill.AmountDueInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(tmpBill.AmountDueInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            SQLcmddetail = SQLcmddetail & ",AmountDueInHomeCurrency=@AmountDueInHomeCurrency"
                        End If

                        ' RefNumber goes in as text, not as a number, so leading zeros such as
                        ' "007" are kept.
                        If tmpBill.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", tmpBill.RefNumber)
                            SQLcmddetail = SQLcmddetail & ",RefNumber=@RefNumber"
                        End If

                        ' The TermsRef pair is written as text under the ListID and FullName rule.
                        If tmpBill.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", tmpBill.TermsRef_ListID)
                            SQLcmddetail = SQLcmddetail & ",TermsRef_ListID=@TermsRef_ListID"
                        End If

                        If tmpBill.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", tmpBill.TermsRef_FullName)
                            SQLcmddetail = SQLcmddetail & ",TermsRef_FullName=@TermsRef_FullName"
                        End If

                        If tmpBill.Memo <> "" Then
                            ' Memo is bracketed because it is a reserved word in Access SQL. The
                            ' parameter's name is not matched to anything, since binding is
                            ' positional.
                            .Parameters.AddWithValue("@FooMemo", tmpBill.Memo)
                            SQLcmddetail = SQLcmddetail & ",[Memo]=@FooMemo"
                        End If

                        ' IsTaxIncluded is converted like the Clear flags. The Boolean parse
                        ' tolerates spaces around "True" or "False".
                        If tmpBill.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(tmpBill.IsTaxIncluded))
                            SQLcmddetail = SQLcmddetail & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The SalesTaxCodeRef pair is text, each half written only when present.
                        If tmpBill.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", tmpBill.SalesTaxCodeRef_ListID)
                            SQLcmddetail = SQLcmddetail & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If tmpBill.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", tmpBill.SalesTaxCodeRef_FullName)
                            SQLcmddetail = SQLcmddetail & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        ' An empty IsPaid keeps the stored flag, so a bill that arrives without
                        ' the field does not switch between paid and unpaid in the table.
                        If tmpBill.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(tmpBill.IsPaid))
                            SQLcmddetail = SQLcmddetail & ",IsPaid=@IsPaid"
                        End If

                        ' OpenAmount uses the same invariant parse as the other money fields. "0"
                        ' is a real value and is written, because only an empty string is skipped.
                        If tmpBill.OpenAmount <> "" Then
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(tmpBill.OpenAmount, Globalization.CultureInfo.InvariantCulture))
                            SQLcmddetail = SQLcmddetail & ",OpenAmount=@OpenAmount"
                        End If

                        ' ExternalGUID is passed as text, and no format check runs on it before it
                        ' is stored.
                        If tmpBill.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tmpBill.ExternalGUID)
                            SQLcmddetail = SQLcmddetail & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' LSData is written as "" on every update, whatever it held before. The
                        ' insert path never sets it.
                        .Parameters.AddWithValue("@LSData", "")
                        ' Because this fragment is always added, the SET list is never empty. With
                        ' every earlier field empty, the text starts "UPDATE bill Set
                        ' ,LSData=@LSData", and the Replace below turns that into a valid
                        ' statement.
                        SQLcmddetail = SQLcmddetail & ",LSData=@LSData"

                        ' UserData is the last SET value, so its parameter sits directly before
                        ' the TxnID parameter for the WHERE clause.
                        If tmpBill.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tmpBill.UserData)
                            SQLcmddetail = SQLcmddetail & ",UserData=@UserData"
                        End If

                        ' The TxnID parameter is added last to line up with the WHERE placeholder
                        ' at the end of the text. Binding is positional, so it must follow every
                        ' SET value.
                        .Parameters.AddWithValue("@TxnID", If(tmpBill.TxnID, ""))
                        ' For a bill with only EditSequence and TxnID set, the finished text is
                        ' "UPDATE bill Set EditSequence=@EditSequence,LSData=@LSData WHERE
                        ' TxnID=@TxnID", with three parameters in that order.
                        SQLcmddetail = SQLcmddetail & " WHERE TxnID=@TxnID"

                        ' The command is attached to the shared connection only after all
                        ' parameters and fragments are in place.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' Values travel as parameters and never enter the SQL text, so this
                        ' case-sensitive Replace can only touch the keyword. "UPDATE bill Set
                        ' ,TxnDate=@TxnDate" becomes "UPDATE bill Set TxnDate=@TxnDate".
                        SQLcmddetail = SQLcmddetail.Replace("Set ,", "Set ")
                        .CommandText = SQLcmddetail
                    End With
                    commandAccess.ExecuteNonQuery()
                    ' The value returned by ExecuteNonQuery is not read, so this counts executed
                    ' updates rather than affected rows.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    'new record, insert
                    SQLcmdfld = ""
                    ' Both lists are emptied here because they still hold the previous INSERT's
                    ' columns.
                    SQLcmdval = ""
                    ' Until the join at the end of this branch, SQLcmddetail holds only this
                    ' prefix. That prefix is what the Catch logs if a field conversion fails
                    ' before the join.
                    SQLcmddetail = "INSERT INTO bill ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear() 'remove previous assigned parameters values

                        ' TxnID is the only column added without a leading comma, so it has to
                        ' stay the first column. Every later column assumes something precedes it.
                        ' Columns with an empty value are omitted, so the new row gets the table
                        ' default for them.
                        If tmpBill.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", tmpBill.TxnID)
                            SQLcmdfld = SQLcmdfld & "TxnID"
                            ' When TxnID is empty, this block is skipped and the next column
                            ' arrives with a leading comma, as in ",TimeCreated". The TrimStart at
                            ' the join removes it, giving "( TimeCreated ) VALUES ( @TimeCreated
                            ' )".
                            SQLcmdval = SQLcmdval & "@TxnID"
                        End If

                        If tmpBill.TimeCreated <> "" Then
                            ' A new row gets TimeCreated only when the source supplies it. This
                            ' code fills in no time of its own when the field is empty.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tmpBill.TimeCreated))
                            SQLcmdfld = SQLcmdfld & ",TimeCreated"
                            SQLcmdval = SQLcmdval & ",@TimeCreated"
                        End If

                        If tmpBill.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tmpBill.TimeModified))
                            SQLcmdfld = SQLcmdfld & ",TimeModified"
                            SQLcmdval = SQLcmdval & ",@TimeModified"
                        End If

                        If tmpBill.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tmpBill.EditSequence)
                            SQLcmdfld = SQLcmdfld & ",EditSequence"
                            SQLcmdval = SQLcmdval & ",@EditSequence"
                        End If

                        If tmpBill.TxnNumber <> "" Then
                            ' Int32.Parse accepts a sign and surrounding spaces, so " 15 " and
                            ' "-3" are stored as 15 and -3, while "15.0" throws.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(tmpBill.TxnNumber))
                            SQLcmdfld = SQLcmdfld & ",TxnNumber"
                            SQLcmdval = SQLcmdval & ",@TxnNumber"
                        End If

                        ' On insert, an omitted half of a reference pair takes the column's table
                        ' default. On update it keeps the value already stored.
                        If tmpBill.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", tmpBill.VendorRef_ListID)
                            SQLcmdfld = SQLcmdfld & ",VendorRef_ListID"
                            SQLcmdval = SQLcmdval & ",@VendorRef_ListID"
                        End If

                        If tmpBill.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", tmpBill.VendorRef_FullName)
                            SQLcmdfld = SQLcmdfld & ",VendorRef_FullName"
                            SQLcmdval = SQLcmdval & ",@VendorRef_FullName"
                        End If

                        If tmpBill.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", tmpBill.APAccountRef_ListID)
                            SQLcmdfld = SQLcmdfld & ",APAccountRef_ListID"
                            SQLcmdval = SQLcmdval & ",@APAccountRef_ListID"
                        End If

                        If tmpBill.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", tmpBill.APAccountRef_FullName)
                            SQLcmdfld = SQLcmdfld & ",APAccountRef_FullName"
                            SQLcmdval = SQLcmdval & ",@APAccountRef_FullName"
                        End If

                        ' TxnDate and DueDate are converted to DateTime, so Access receives date
                        ' values rather than text.
                        If tmpBill.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(tmpBill.TxnDate))
                            SQLcmdfld = SQLcmdfld & ",TxnDate"
                            SQLcmdval = SQLcmdval & ",@TxnDate"
                        End If

                        If tmpBill.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(tmpBill.DueDate))
                            SQLcmdfld = SQLcmdfld & ",DueDate"
                            SQLcmdval = SQLcmdval & ",@DueDate"
                        End If

                        ' Money fields go in as Decimal after the invariant parse, so "1234.56"
                        ' and "1,234.56" both give 1234.56.
                        If tmpBill.AmountDue <> "" Then
                            .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(tmpBill.AmountDue, Globalization.CultureInfo.InvariantCulture))
                            SQLcmdfld = SQLcmdfld & ",AmountDue"
                            SQLcmdval = SQLcmdval & ",@AmountDue"
                        End If

                        If tmpBill.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", tmpBill.CurrencyRef_ListID)
                            SQLcmdfld = SQLcmdfld & ",CurrencyRef_ListID"
                            SQLcmdval = SQLcmdval & ",@CurrencyRef_ListID"
                        End If

                        If tmpBill.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", tmpBill.CurrencyRef_FullName)
                            SQLcmdfld = SQLcmdfld & ",CurrencyRef_FullName"
                            SQLcmdval = SQLcmdval & ",@CurrencyRef_FullName"
                        End If

                        If tmpBill.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(tmpBill.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            SQLcmdfld = SQLcmdfld & ",ExchangeRate"
                            SQLcmdval = SQLcmdval & ",@ExchangeRate"
                        End If

                        If tmpBill.ClearExpenseLines <> "" Then
                            .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(tmpBill.ClearExpenseLines))
                            SQLcmdfld = SQLcmdfld & ",ClearExpenseLines"
                            SQLcmdval = SQLcmdval & ",@ClearExpenseLines"
                        End If

                        If tmpBill.ClearItemLines <> "" Then
                            .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(tmpBill.ClearItemLines))
                            SQLcmdfld = SQLcmdfld & ",ClearItemLines"
                            SQLcmdval = SQLcmdval & ",@ClearItemLines"
                        End If

                        If tmpBill.AmountDueInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(tmpBill.AmountDueInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            SQLcmdfld = SQLcmdfld & ",AmountDueInHomeCurrency"
                            SQLcmdval = SQLcmdval & ",@AmountDueInHomeCurrency"
                        End If

                        If tmpBill.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", tmpBill.RefNumber)
                            SQLcmdfld = SQLcmdfld & ",RefNumber"
                            SQLcmdval = SQLcmdval & ",@RefNumber"
                        End If

                        If tmpBill.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", tmpBill.TermsRef_ListID)
                            SQLcmdfld = SQLcmdfld & ",TermsRef_ListID"
                            SQLcmdval = SQLcmdval & ",@TermsRef_ListID"
                        End If

                        If tmpBill.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", tmpBill.TermsRef_FullName)
                            SQLcmdfld = SQLcmdfld & ",TermsRef_FullName"
                            SQLcmdval = SQLcmdval & ",@TermsRef_FullName"
                        End If

                        ' Memo uses the same [Memo] brackets and @FooMemo placeholder as the
                        ' UPDATE.
                        If tmpBill.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", tmpBill.Memo)
                            SQLcmdfld = SQLcmdfld & ",[Memo]"
                            SQLcmdval = SQLcmdval & ",@FooMemo"
                        End If

                        If tmpBill.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(tmpBill.IsTaxIncluded))
                            SQLcmdfld = SQLcmdfld & ",IsTaxIncluded"
                            SQLcmdval = SQLcmdval & ",@IsTaxIncluded"
                        End If

                        If tmpBill.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", tmpBill.SalesTaxCodeRef_ListID)
                            SQLcmdfld = SQLcmdfld & ",SalesTaxCodeRef_ListID"
                            SQLcmdval = SQLcmdval & ",@SalesTaxCodeRef_ListID"
                        End If

                        If tmpBill.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", tmpBill.SalesTaxCodeRef_FullName)
                            SQLcmdfld = SQLcmdfld & ",SalesTaxCodeRef_FullName"
                            SQLcmdval = SQLcmdval & ",@SalesTaxCodeRef_FullName"
                        End If

                        If tmpBill.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(tmpBill.IsPaid))
                            SQLcmdfld = SQLcmdfld & ",IsPaid"
                            SQLcmdval = SQLcmdval & ",@IsPaid"
                        End If

                        ' The vendor address columns come later here than in the UPDATE. Within
                        ' one statement, the column list, the placeholder list and the parameter
                        ' order only have to agree with each other, and the paired blocks keep
                        ' them in step.
                        If tmpBill.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", tmpBill.VendorAddress_Addr1)
                            SQLcmdfld = SQLcmdfld & ",VendorAddress_Addr1"
                            SQLcmdval = SQLcmdval & ",@VendorAddress_Addr1"
                        End If

                        If tmpBill.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", tmpBill.VendorAddress_Addr2)
                            SQLcmdfld = SQLcmdfld & ",VendorAddress_Addr2"
                            SQLcmdval = SQLcmdval & ",@VendorAddress_Addr2"
                        End If

                        If tmpBill.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", tmpBill.VendorAddress_Addr3)
                            SQLcmdfld = SQLcmdfld & ",VendorAddress_Addr3"
                            SQLcmdval = SQLcmdval & ",@VendorAddress_Addr3"
                        End If

                        If tmpBill.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", tmpBill.VendorAddress_Addr4)
                            SQLcmdfld = SQLcmdfld & ",VendorAddress_Addr4"
                            SQLcmdval = SQLcmdval & ",@VendorAddress_Addr4"
                        End If

                        If tmpBill.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", tmpBill.VendorAddress_Addr5)
                            SQLcmdfld = SQLcmdfld & ",VendorAddress_Addr5"
                            SQLcmdval = SQLcmdval & ",@VendorAddress_Addr5"
                        End If

                        If tmpBill.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", tmpBill.VendorAddress_City)
                            SQLcmdfld = SQLcmdfld & ",VendorAddress_City"
                            SQLcmdval = SQLcmdval & ",@VendorAddress_City"
                        End If

                        If tmpBill.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", tmpBill.VendorAddress_State)
                            SQLcmdfld = SQLcmdfld & ",VendorAddress_State"
                            SQLcmdval = SQLcmdval & ",@VendorAddress_State"
                        End If

                        If tmpBill.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", tmpBill.VendorAddress_PostalCode)
                            SQLcmdfld = SQLcmdfld & ",VendorAddress_PostalCode"
                            SQLcmdval = SQLcmdval & ",@VendorAddress_PostalCode"
                        End If

                        If tmpBill.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", tmpBill.VendorAddress_Country)
                            SQLcmdfld = SQLcmdfld & ",VendorAddress_Country"
                            SQLcmdval = SQLcmdval & ",@VendorAddress_Country"
                        End If

                        ' VendorAddress_Note closes the address block. The remaining columns are
                        ' OpenAmount, ExternalGUID and UserData, in that order.
                        If tmpBill.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", tmpBill.VendorAddress_Note)
                            SQLcmdfld = SQLcmdfld & ",VendorAddress_Note"
                            SQLcmdval = SQLcmdval & ",@VendorAddress_Note"
                        End If

                        If tmpBill.OpenAmount <> "" Then
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(tmpBill.OpenAmount, Globalization.CultureInfo.InvariantCulture))
                            SQLcmdfld = SQLcmdfld & ",OpenAmount"
                            SQLcmdval = SQLcmdval & ",@OpenAmount"
                        End If

                        If tmpBill.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tmpBill.ExternalGUID)
                            SQLcmdfld = SQLcmdfld & ",ExternalGUID"
                            SQLcmdval = SQLcmdval & ",@ExternalGUID"
                        End If

                        If tmpBill.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tmpBill.UserData)
                            SQLcmdfld = SQLcmdfld & ",UserData"
                            SQLcmdval = SQLcmdval & ",@UserData"
                        End If

                        ' With only TxnID and TimeCreated set, this yields "INSERT INTO bill (
                        ' TxnID,TimeCreated ) VALUES ( @TxnID,@TimeCreated )".
                        SQLcmddetail = SQLcmddetail & SQLcmdfld.TrimStart(","c) & " ) " & "VALUES" & " ( " & SQLcmdval.TrimStart(","c) & " )"
                        ' As in the UPDATE branch, the connection is attached last and the
                        ' statement runs immediately below.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SQLcmddetail
                    End With
                    ' gRowsAdded is increased only after this call returns. A throw here skips the
                    ' count and goes to the Catch.
                    commandAccess.ExecuteNonQuery()
                    GlobalVariable.gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandAccess is a shared field, so this disposes whichever command it held when
                ' the failure came. That may be the count query from this same bill.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' Logs the SQL text with its placeholders, not the bound values, then records the
                ' error against the bill's TxnID. The loop continues with the next bill.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & tmpBill.TxnID & ". " & SQLcmddetail & " " & ex.Message, gMyName, False)
                ' Header failures are filed under TableNameQB, while the child passes below use
                ' fixed names such as "LinkedTxn".
                NewError(TableNameQB, "Populating Access", ex.Message, tmpBill.TxnID)
            End Try

        Next

        'Link Transactions
        If gSupportSubTablesPopulate = True Then
            ' Child tables are written in separate passes over all bills, after every bill header.
            ' A child pass still runs for a bill whose header insert or update failed above.
            For Each tmpBill In _billList
                ' A bill with an empty list gets only the delete, so any linkedtxnret rows it
                ' already has are removed.
                If tmpBill.linkedTxnList.Count > 0 Then
                    ' Status is raised before the cancel check and again after the delete, so a
                    ' listener sees the same text twice for each bill that has linked
                    ' transactions.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                    ' Cancelling here leaves the linked rows of earlier bills already rewritten.
                    ' Later bills keep their old child rows, and the expense, item and group
                    ' passes do not run.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Runs once per bill, keyed by the bill's TxnID, before its linked
                    ' transactions are inserted. The inserts below are meant to replace the bill's
                    ' rows, not add to them.
                    DeleteChildRecordFromDB("linkedtxnret", tmpBill.TxnID)

                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' Progress restarts for each bill. A bill with 3 linked transactions raises
                    ' (1,3), (2,3), (3,3).
                    Dim intCtr As Long = 0
                    Dim intTot As Long = tmpBill.linkedTxnList.Count
                    For Each tmpDetail In tmpBill.linkedTxnList
                        Try
                            ' The increment is the first statement in the Try, so a row that fails
                            ' still advances the counter, and the last event still reports intTot
                            ' of intTot.
                            intCtr = intCtr + 1
                            RaiseEvent RecordEvent(CInt(intCtr), CInt(intTot))

                            SQLcmdfld = ""
                            SQLcmdval = ""
                            ' Each linked transaction gets its own INSERT built from emptied
                            ' lists, so nothing carries over from the previous row.
                            SQLcmddetail = "INSERT INTO linkedtxnret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                'line item one
                                If tmpDetail.TxnID <> "" Then
                                    ' This TxnID is the linked transaction's own key from
                                    ' tmpDetail, not the bill's. The bill is associated with the
                                    ' row only through PARENT_IDKEY, when that is set.
                                    .Parameters.AddWithValue("@TxnID", tmpDetail.TxnID)
                                    SQLcmdfld = SQLcmdfld & "TxnID"
                                    SQLcmdval = SQLcmdval & "@TxnID"
                                End If


                                ' TxnType and LinkType are stored as the text received.
                                If tmpDetail.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", tmpDetail.TxnType)
                                    SQLcmdfld = SQLcmdfld & ",TxnType"
                                    SQLcmdval = SQLcmdval & ",@TxnType"
                                End If

                                If tmpDetail.TxnDate <> "" Then
                                    ' TxnDate here uses the same current-culture parse as the bill
                                    ' header.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(tmpDetail.TxnDate))
                                    SQLcmdfld = SQLcmdfld & ",TxnDate"
                                    SQLcmdval = SQLcmdval & ",@TxnDate"
                                End If

                                If tmpDetail.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", tmpDetail.RefNumber)
                                    SQLcmdfld = SQLcmdfld & ",RefNumber"
                                    SQLcmdval = SQLcmdval & ",@RefNumber"
                                End If

                                If tmpDetail.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", tmpDetail.LinkType)
                                    SQLcmdfld = SQLcmdfld & ",LinkType"
                                    SQLcmdval = SQLcmdval & ",@LinkType"
                                End If

                                If tmpDetail.Amount <> "" Then
                                    ' Amount uses the invariant parse, so "-25.00" is stored as
                                    ' -25.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(tmpDetail.Amount, Globalization.CultureInfo.InvariantCulture))
                                    SQLcmdfld = SQLcmdfld & ",Amount"
                                    SQLcmdval = SQLcmdval & ",@Amount"
                                End If

                                ' PARENT_IDKEY is written only when non-empty. A linked
                                ' transaction without it gets a row with no parent key value from
                                ' this code.
                                If tmpDetail.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", tmpDetail.PARENT_IDKEY)
                                    SQLcmdfld = SQLcmdfld & ",PARENT_IDKEY"
                                    SQLcmdval = SQLcmdval & ",@PARENT_IDKEY"
                                End If

                                ' CStr of Nothing compares equal to "" in VB, so a missing SeqNum
                                ' leaves the column out. Any other value must parse as an Int32,
                                ' or the row fails.
                                If CStr(tmpDetail.SeqNum) = "" Then
                                    'hmm, generator must not support it
                                Else
                                    ' A numeric SeqNum of 0 becomes "0" through CStr, which is not
                                    ' empty, so it is written as 0. Only a value whose string form
                                    ' is empty leaves the column out.
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(CStr(tmpDetail.SeqNum)))
                                    SQLcmdfld = SQLcmdfld & ",SeqNum"
                                    SQLcmdval = SQLcmdval & ",@SeqNum"
                                End If

                                ' With only TxnID and Amount set, this yields "INSERT INTO
                                ' linkedtxnret ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                                SQLcmddetail = SQLcmddetail & SQLcmdfld.TrimStart(","c) & " ) " & "VALUES" & " ( " & SQLcmdval.TrimStart(","c) & " )"
                                ' All columns and placeholders are final here. The connection is
                                ' attached and the text set just before execution.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmddetail
                            End With
                            ' Each linked transaction runs as its own statement, so rows inserted
                            ' before a failure stay in the table.
                            commandAccess.ExecuteNonQuery()
                        Catch ex As Exception
                            ' Disposes the command for the failing row only. Rows already written
                            ' for this bill are kept.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            ' A failing row is logged under its own TxnID, and the remaining rows
                            ' of this bill are still attempted.
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & tmpDetail.TxnID & ". " & SQLcmddetail & " " & ex.Message, gMyName, False)
                            NewError("LinkedTxn", "Populating Access", ex.Message, tmpDetail.TxnID)
                        End Try
                    Next
                Else
                    ' A bill with no linked transactions gets the delete only. This branch has no
                    ' cancel check and raises no status or progress events.
                    DeleteChildRecordFromDB("linkedtxnret", tmpBill.TxnID)
                End If
            Next

            'ExpenseLineRet
            For Each tmpBill In _billList
                ' The cancel check in this pass is reached only for bills that have expense lines.
                If tmpBill.expenseLineRetList.Count > 0 Then
                    ' Unlike the linked-transaction pass, no status event comes before this check.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Clears the expense lines keyed by the bill's TxnID before inserting. A bill
                    ' with no expense lines has its rows cleared by the Else branch below.
                    DeleteChildRecordFromDB("expenselineret", tmpBill.TxnID)
                    ' Here the status is raised after the delete, once per bill that has expense
                    ' lines.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' Progress restarts at 1 for each bill and counts only this bill's expense
                    ' lines.
                    Dim intCtr As Long = 0
                    Dim intTot As Long = tmpBill.expenseLineRetList.Count
                    For Each tmpDetail In tmpBill.expenseLineRetList
                        Try
                            intCtr = intCtr + 1
                            RaiseEvent RecordEvent(CInt(intCtr), CInt(intTot))

                            SQLcmdfld = ""
                            SQLcmdval = ""
                            ' Each expense line gets new statement text and a new command. The two
                            ' lists were emptied just above.
                            SQLcmddetail = "INSERT INTO expenselineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                'line item one
                                If tmpDetail.TxnLineID <> "" Then
                                    ' TxnLineID is the first column. When it is empty, the next
                                    ' column's leading comma is trimmed when the text is joined.
                                    .Parameters.AddWithValue("@TxnLineID", tmpDetail.TxnLineID)
                                    SQLcmdfld = SQLcmdfld & "TxnLineID"
                                    SQLcmdval = SQLcmdval & "@TxnLineID"
                                End If

                                ' The AccountRef pair is written as two text columns, each only
                                ' when present.
                                If tmpDetail.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", tmpDetail.AccountRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",AccountRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@AccountRef_ListID"
                                End If

                                If tmpDetail.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", tmpDetail.AccountRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",AccountRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@AccountRef_FullName"
                                End If

                                If tmpDetail.Amount <> "" Then
                                    ' A thousands separator is accepted, so "1,250.00" is stored
                                    ' as 1250.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(tmpDetail.Amount, Globalization.CultureInfo.InvariantCulture))
                                    SQLcmdfld = SQLcmdfld & ",Amount"
                                    SQLcmdval = SQLcmdval & ",@Amount"
                                End If

                                ' Memo is bracketed here as in the bill statements, with the same
                                ' @FooMemo placeholder.
                                If tmpDetail.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", tmpDetail.Memo)
                                    SQLcmdfld = SQLcmdfld & ",[Memo]"
                                    SQLcmdval = SQLcmdval & ",@FooMemo"
                                End If

                                ' Customer, class, sales tax code and sales rep references each
                                ' become two independent text columns.
                                If tmpDetail.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", tmpDetail.CustomerRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",CustomerRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@CustomerRef_ListID"
                                End If

                                If tmpDetail.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", tmpDetail.CustomerRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",CustomerRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@CustomerRef_FullName"
                                End If

                                If tmpDetail.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", tmpDetail.ClassRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",ClassRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@ClassRef_ListID"
                                End If

                                If tmpDetail.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", tmpDetail.ClassRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",ClassRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@ClassRef_FullName"
                                End If

                                If tmpDetail.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", tmpDetail.SalesTaxCodeRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",SalesTaxCodeRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@SalesTaxCodeRef_ListID"
                                End If

                                If tmpDetail.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", tmpDetail.SalesTaxCodeRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",SalesTaxCodeRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@SalesTaxCodeRef_FullName"
                                End If

                                ' BillableStatus is stored as the text received, with no check
                                ' against a list of allowed values.
                                If tmpDetail.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", tmpDetail.BillableStatus)
                                    SQLcmdfld = SQLcmdfld & ",BillableStatus"
                                    SQLcmdval = SQLcmdval & ",@BillableStatus"
                                End If

                                If tmpDetail.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", tmpDetail.SalesRepRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",SalesRepRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@SalesRepRef_ListID"
                                End If

                                If tmpDetail.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", tmpDetail.SalesRepRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",SalesRepRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@SalesRepRef_FullName"
                                End If

                                'other rets
                                If tmpDetail.CustomField1 <> "" Then
                                    ' The fifteen custom fields are plain text columns, each
                                    ' omitted when empty. A line with only CustomField7 set adds
                                    ' just ",CustomField7" and ",@CustomField7".
                                    .Parameters.AddWithValue("@CustomField1", tmpDetail.CustomField1)
                                    SQLcmdfld = SQLcmdfld & ",CustomField1"
                                    SQLcmdval = SQLcmdval & ",@CustomField1"
                                End If

                                If tmpDetail.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", tmpDetail.CustomField2)
                                    SQLcmdfld = SQLcmdfld & ",CustomField2"
                                    SQLcmdval = SQLcmdval & ",@CustomField2"
                                End If

                                If tmpDetail.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", tmpDetail.CustomField3)
                                    SQLcmdfld = SQLcmdfld & ",CustomField3"
                                    SQLcmdval = SQLcmdval & ",@CustomField3"
                                End If

                                If tmpDetail.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", tmpDetail.CustomField4)
                                    SQLcmdfld = SQLcmdfld & ",CustomField4"
                                    SQLcmdval = SQLcmdval & ",@CustomField4"
                                End If

                                If tmpDetail.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", tmpDetail.CustomField5)
                                    SQLcmdfld = SQLcmdfld & ",CustomField5"
                                    SQLcmdval = SQLcmdval & ",@CustomField5"
                                End If

                                If tmpDetail.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", tmpDetail.CustomField6)
                                    SQLcmdfld = SQLcmdfld & ",CustomField6"
                                    SQLcmdval = SQLcmdval & ",@CustomField6"
                                End If

                                If tmpDetail.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", tmpDetail.CustomField7)
                                    SQLcmdfld = SQLcmdfld & ",CustomField7"
                                    SQLcmdval = SQLcmdval & ",@CustomField7"
                                End If

                                If tmpDetail.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", tmpDetail.CustomField8)
                                    SQLcmdfld = SQLcmdfld & ",CustomField8"
                                    SQLcmdval = SQLcmdval & ",@CustomField8"
                                End If

                                If tmpDetail.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", tmpDetail.CustomField9)
                                    SQLcmdfld = SQLcmdfld & ",CustomField9"
                                    SQLcmdval = SQLcmdval & ",@CustomField9"
                                End If

                                If tmpDetail.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", tmpDetail.CustomField10)
                                    SQLcmdfld = SQLcmdfld & ",CustomField10"
                                    SQLcmdval = SQLcmdval & ",@CustomField10"
                                End If

                                If tmpDetail.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", tmpDetail.CustomField11)
                                    SQLcmdfld = SQLcmdfld & ",CustomField11"
                                    SQLcmdval = SQLcmdval & ",@CustomField11"
                                End If

                                If tmpDetail.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", tmpDetail.CustomField12)
                                    SQLcmdfld = SQLcmdfld & ",CustomField12"
                                    SQLcmdval = SQLcmdval & ",@CustomField12"
                                End If

                                If tmpDetail.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", tmpDetail.CustomField13)
                                    SQLcmdfld = SQLcmdfld & ",CustomField13"
                                    SQLcmdval = SQLcmdval & ",@CustomField13"
                                End If

                                If tmpDetail.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", tmpDetail.CustomField14)
                                    SQLcmdfld = SQLcmdfld & ",CustomField14"
                                    SQLcmdval = SQLcmdval & ",@CustomField14"
                                End If

                                ' CustomField15 is the last custom column. PARENT_IDKEY and SeqNum
                                ' follow.
                                If tmpDetail.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", tmpDetail.CustomField15)
                                    SQLcmdfld = SQLcmdfld & ",CustomField15"
                                    SQLcmdval = SQLcmdval & ",@CustomField15"
                                End If

                                ' PARENT_IDKEY and SeqNum close the column list in every child
                                ' INSERT in this method.
                                If tmpDetail.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", tmpDetail.PARENT_IDKEY)
                                    SQLcmdfld = SQLcmdfld & ",PARENT_IDKEY"
                                    SQLcmdval = SQLcmdval & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum text that is not a whole number makes Int32.Parse throw,
                                ' and this expense line is skipped through the Catch.
                                If CStr(tmpDetail.SeqNum) = "" Then
                                    'hmm, generator must not support it
                                Else
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(CStr(tmpDetail.SeqNum)))
                                    SQLcmdfld = SQLcmdfld & ",SeqNum"
                                    SQLcmdval = SQLcmdval & ",@SeqNum"
                                End If

                                ' A line with TxnLineID, Amount and SeqNum gives "INSERT INTO
                                ' expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@SeqNum )".
                                SQLcmddetail = SQLcmddetail & SQLcmdfld.TrimStart(","c) & " ) " & "VALUES" & " ( " & SQLcmdval.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmddetail
                            End With
                            ' Each expense line commits as its own statement, so earlier lines
                            ' stay if a later one fails.
                            commandAccess.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            ' The failing expense line is recorded under its TxnLineID, and the
                            ' bill's remaining lines are still attempted.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & tmpDetail.TxnLineID & ". " & SQLcmddetail & " " & ex.Message, gMyName, False)
                            NewError("ExpenseLineRet", "Populating Access", ex.Message, tmpDetail.TxnLineID)
                        End Try
                    Next
                Else
                    ' The Else delete runs for bills with no expense lines, with no cancel check
                    ' before it.
                    DeleteChildRecordFromDB("expenselineret", tmpBill.TxnID)
                End If
            Next

            'ItemLineRet
            For Each tmpBill In _billList
                ' This pass follows the expense pass: a cancel check, a delete passed the bill's
                ' TxnID, then one INSERT per direct item line.
                If tmpBill.itemLineRetList.Count > 0 Then
                    ' Cancelling here leaves every bill's linked and expense rows already
                    ' rewritten, and the item lines of earlier bills as well.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Clears the item lines keyed by the bill's TxnID before inserting. A bill
                    ' with no item lines has its rows cleared by the Else branch below.
                    DeleteChildRecordFromDB("itemlineret", tmpBill.TxnID)
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim intCtr As Long = 0
                    ' Only the bill's direct item lines are counted. Lines nested in item groups
                    ' are written in the group pass and are not part of this total.
                    Dim intTot As Long = tmpBill.itemLineRetList.Count
                    For Each tmpDetail In tmpBill.itemLineRetList
                        Try
                            intCtr = intCtr + 1
                            RaiseEvent RecordEvent(CInt(intCtr), CInt(intTot))

                            SQLcmdfld = ""
                            SQLcmdval = ""
                            ' Direct item lines go into itemlineret. The group pass later inserts
                            ' nested group lines into the same table.
                            SQLcmddetail = "INSERT INTO itemlineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                'line item one
                                If tmpDetail.TxnLineID <> "" Then
                                    ' TxnLineID leads the column list here too, and the TrimStart
                                    ' at the join covers the case where it is empty.
                                    .Parameters.AddWithValue("@TxnLineID", tmpDetail.TxnLineID)
                                    SQLcmdfld = SQLcmdfld & "TxnLineID"
                                    SQLcmdval = SQLcmdval & "@TxnLineID"
                                End If

                                ' The ItemRef pair is stored as separate ListID and FullName text
                                ' columns.
                                If tmpDetail.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", tmpDetail.ItemRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",ItemRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@ItemRef_ListID"
                                End If

                                If tmpDetail.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", tmpDetail.ItemRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",ItemRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@ItemRef_FullName"
                                End If

                                If tmpDetail.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", tmpDetail.SalesRepRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",SalesRepRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@SalesRepRef_ListID"
                                End If

                                If tmpDetail.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", tmpDetail.SalesRepRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",SalesRepRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@SalesRepRef_FullName"
                                End If

                                ' The InvSiteRef and InvSiteLocRef pairs are written only when the
                                ' source carries them. An empty pair adds no columns.
                                If tmpDetail.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", tmpDetail.InvSiteRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",InvSiteRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@InvSiteRef_ListID"
                                End If

                                If tmpDetail.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", tmpDetail.InvSiteRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",InvSiteRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@InvSiteRef_FullName"
                                End If

                                If tmpDetail.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", tmpDetail.InvSiteLocRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",InvSiteLocRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@InvSiteLocRef_ListID"
                                End If

                                If tmpDetail.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", tmpDetail.InvSiteLocRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",InvSiteLocRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are text, so values such as "000123"
                                ' keep their leading zeros.
                                If tmpDetail.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", tmpDetail.SerialNumber)
                                    SQLcmdfld = SQLcmdfld & ",SerialNumber"
                                    SQLcmdval = SQLcmdval & ",@SerialNumber"
                                End If

                                If tmpDetail.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", tmpDetail.LotNumber)
                                    SQLcmdfld = SQLcmdfld & ",LotNumber"
                                    SQLcmdval = SQLcmdval & ",@LotNumber"
                                End If

                                ' Desc is a reserved word in Access SQL, hence the brackets around
                                ' the column name.
                                If tmpDetail.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", tmpDetail.Desc)
                                    SQLcmdfld = SQLcmdfld & ",[Desc]"
                                    SQLcmdval = SQLcmdval & ",@FooDesc"
                                End If

                                If tmpDetail.Quantity <> "" Then
                                    ' Quantity becomes a Decimal after the invariant parse, so a
                                    ' fractional quantity such as "2.5" is kept exactly.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(tmpDetail.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    SQLcmdfld = SQLcmdfld & ",Quantity"
                                    SQLcmdval = SQLcmdval & ",@Quantity"
                                End If

                                ' UnitOfMeasure is stored as text, with no lookup against any
                                ' other table.
                                If tmpDetail.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", tmpDetail.UnitOfMeasure)
                                    SQLcmdfld = SQLcmdfld & ",UnitOfMeasure"
                                    SQLcmdval = SQLcmdval & ",@UnitOfMeasure"
                                End If

                                ' The OverrideUOMSetRef pair is stored as text like the other
                                ' references.
                                If tmpDetail.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", tmpDetail.OverrideUOMSetRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",OverrideUOMSetRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@OverrideUOMSetRef_ListID"
                                End If

                                If tmpDetail.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", tmpDetail.OverrideUOMSetRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",OverrideUOMSetRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Cost and Amount are separate Decimal columns, and neither is
                                ' derived from Quantity here.
                                If tmpDetail.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(tmpDetail.Cost, Globalization.CultureInfo.InvariantCulture))
                                    SQLcmdfld = SQLcmdfld & ",Cost"
                                    SQLcmdval = SQLcmdval & ",@Cost"
                                End If

                                If tmpDetail.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(tmpDetail.Amount, Globalization.CultureInfo.InvariantCulture))
                                    SQLcmdfld = SQLcmdfld & ",Amount"
                                    SQLcmdval = SQLcmdval & ",@Amount"
                                End If

                                If tmpDetail.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", tmpDetail.CustomerRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",CustomerRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@CustomerRef_ListID"
                                End If

                                If tmpDetail.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", tmpDetail.CustomerRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",CustomerRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@CustomerRef_FullName"
                                End If

                                If tmpDetail.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", tmpDetail.ClassRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",ClassRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@ClassRef_ListID"
                                End If

                                If tmpDetail.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", tmpDetail.ClassRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",ClassRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@ClassRef_FullName"
                                End If

                                If tmpDetail.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", tmpDetail.SalesTaxCodeRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",SalesTaxCodeRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@SalesTaxCodeRef_ListID"
                                End If

                                If tmpDetail.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", tmpDetail.SalesTaxCodeRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",SalesTaxCodeRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@SalesTaxCodeRef_FullName"
                                End If

                                ' BillableStatus is text, as in expense lines.
                                If tmpDetail.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", tmpDetail.BillableStatus)
                                    SQLcmdfld = SQLcmdfld & ",BillableStatus"
                                    SQLcmdval = SQLcmdval & ",@BillableStatus"
                                End If

                                ' LinkedTxnID and LinkedTxnLineID are text columns, written only
                                ' when set.
                                If tmpDetail.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", tmpDetail.LinkedTxnID)
                                    SQLcmdfld = SQLcmdfld & ",LinkedTxnID"
                                    SQLcmdval = SQLcmdval & ",@LinkedTxnID"
                                End If

                                If tmpDetail.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", tmpDetail.LinkedTxnLineID)
                                    SQLcmdfld = SQLcmdfld & ",LinkedTxnLineID"
                                    SQLcmdval = SQLcmdval & ",@LinkedTxnLineID"
                                End If

                                'other rets
                                If tmpDetail.CustomField1 <> "" Then
                                    ' Custom fields 1 to 15 follow under the same rule as in
                                    ' expense lines.
                                    .Parameters.AddWithValue("@CustomField1", tmpDetail.CustomField1)
                                    SQLcmdfld = SQLcmdfld & ",CustomField1"
                                    SQLcmdval = SQLcmdval & ",@CustomField1"
                                End If

                                If tmpDetail.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", tmpDetail.CustomField2)
                                    SQLcmdfld = SQLcmdfld & ",CustomField2"
                                    SQLcmdval = SQLcmdval & ",@CustomField2"
                                End If

                                If tmpDetail.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", tmpDetail.CustomField3)
                                    SQLcmdfld = SQLcmdfld & ",CustomField3"
                                    SQLcmdval = SQLcmdval & ",@CustomField3"
                                End If

                                If tmpDetail.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", tmpDetail.CustomField4)
                                    SQLcmdfld = SQLcmdfld & ",CustomField4"
                                    SQLcmdval = SQLcmdval & ",@CustomField4"
                                End If

                                If tmpDetail.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", tmpDetail.CustomField5)
                                    SQLcmdfld = SQLcmdfld & ",CustomField5"
                                    SQLcmdval = SQLcmdval & ",@CustomField5"
                                End If

                                If tmpDetail.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", tmpDetail.CustomField6)
                                    SQLcmdfld = SQLcmdfld & ",CustomField6"
                                    SQLcmdval = SQLcmdval & ",@CustomField6"
                                End If

                                If tmpDetail.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", tmpDetail.CustomField7)
                                    SQLcmdfld = SQLcmdfld & ",CustomField7"
                                    SQLcmdval = SQLcmdval & ",@CustomField7"
                                End If

                                If tmpDetail.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", tmpDetail.CustomField8)
                                    SQLcmdfld = SQLcmdfld & ",CustomField8"
                                    SQLcmdval = SQLcmdval & ",@CustomField8"
                                End If

                                If tmpDetail.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", tmpDetail.CustomField9)
                                    SQLcmdfld = SQLcmdfld & ",CustomField9"
                                    SQLcmdval = SQLcmdval & ",@CustomField9"
                                End If

                                If tmpDetail.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", tmpDetail.CustomField10)
                                    SQLcmdfld = SQLcmdfld & ",CustomField10"
                                    SQLcmdval = SQLcmdval & ",@CustomField10"
                                End If

                                If tmpDetail.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", tmpDetail.CustomField11)
                                    SQLcmdfld = SQLcmdfld & ",CustomField11"
                                    SQLcmdval = SQLcmdval & ",@CustomField11"
                                End If

                                If tmpDetail.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", tmpDetail.CustomField12)
                                    SQLcmdfld = SQLcmdfld & ",CustomField12"
                                    SQLcmdval = SQLcmdval & ",@CustomField12"
                                End If

                                If tmpDetail.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", tmpDetail.CustomField13)
                                    SQLcmdfld = SQLcmdfld & ",CustomField13"
                                    SQLcmdval = SQLcmdval & ",@CustomField13"
                                End If

                                If tmpDetail.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", tmpDetail.CustomField14)
                                    SQLcmdfld = SQLcmdfld & ",CustomField14"
                                    SQLcmdval = SQLcmdval & ",@CustomField14"
                                End If

                                If tmpDetail.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", tmpDetail.CustomField15)
                                    SQLcmdfld = SQLcmdfld & ",CustomField15"
                                    SQLcmdval = SQLcmdval & ",@CustomField15"
                                End If

                                ' PARENT_IDKEY and GroupPARENT_IDKEY are both optional. A direct
                                ' item line with an empty GroupPARENT_IDKEY adds no group column.
                                If tmpDetail.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", tmpDetail.PARENT_IDKEY)
                                    SQLcmdfld = SQLcmdfld & ",PARENT_IDKEY"
                                    SQLcmdval = SQLcmdval & ",@PARENT_IDKEY"
                                End If

                                If tmpDetail.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", tmpDetail.GroupPARENT_IDKEY)
                                    SQLcmdfld = SQLcmdfld & ",GroupPARENT_IDKEY"
                                    SQLcmdval = SQLcmdval & ",@GroupPARENT_IDKEY"
                                End If

                                ' SeqNum gets the same CStr test and Int32.Parse as in the other
                                ' passes.
                                If CStr(tmpDetail.SeqNum) = "" Then
                                    'hmm, generator must not support it
                                Else
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(CStr(tmpDetail.SeqNum)))
                                    SQLcmdfld = SQLcmdfld & ",SeqNum"
                                    SQLcmdval = SQLcmdval & ",@SeqNum"
                                End If

                                ' A line with TxnLineID, ItemRef_FullName and Quantity gives
                                ' "INSERT INTO itemlineret ( TxnLineID,ItemRef_FullName,Quantity )
                                ' VALUES ( @TxnLineID,@ItemRef_FullName,@Quantity )".
                                SQLcmddetail = SQLcmddetail & SQLcmdfld.TrimStart(","c) & " ) " & "VALUES" & " ( " & SQLcmdval.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmddetail
                            End With
                            ' Each direct item line commits on its own, so lines before a failure
                            ' remain.
                            commandAccess.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            ' The failing item line is recorded under its TxnLineID, and the
                            ' bill's remaining lines are still attempted.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & tmpDetail.TxnLineID & ". " & SQLcmddetail & " " & ex.Message, gMyName, False)
                            NewError("ItemLineRet", "Populating Access", ex.Message, tmpDetail.TxnLineID)
                        End Try
                    Next
                Else
                    ' A bill with no direct item lines gets only the delete, passed its TxnID.
                    DeleteChildRecordFromDB("itemlineret", tmpBill.TxnID)
                End If
            Next

            'ItemGroupLineRet
            For Each tmpBill In _billList
                ' Group lines are processed last, after every bill's direct item lines have been
                ' rewritten.
                If tmpBill.itemGroupLineRetList.Count > 0 Then
                    ' Cancelling here leaves all earlier passes complete and the group lines of
                    ' earlier bills rewritten.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Clears the item group lines keyed by the bill's TxnID before inserting. A
                    ' bill with no group lines has its rows cleared by the Else branch below.
                    DeleteChildRecordFromDB("itemgrouplineret", tmpBill.TxnID)
                    ' The status text for this pass is "ItemGroupLine", the same name used when
                    ' group errors are recorded below.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim intCtr As Long = 0
                    ' The total counts group lines only. Nested item lines raise no progress
                    ' events.
                    Dim intTot As Long = tmpBill.itemGroupLineRetList.Count
                    For Each tmpDetail In tmpBill.itemGroupLineRetList
                        Try
                            intCtr = intCtr + 1
                            RaiseEvent RecordEvent(CInt(intCtr), CInt(intTot))

                            SQLcmdfld = ""
                            SQLcmdval = ""
                            ' Each group row gets its own INSERT into itemgrouplineret.
                            SQLcmddetail = "INSERT INTO itemgrouplineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                'line item one
                                If tmpDetail.TxnLineID <> "" Then
                                    ' The group's TxnLineID also goes to the
                                    ' DeleteChildRecordFromDB call for its nested item lines. An
                                    ' empty TxnLineID is passed to that call unchanged.
                                    .Parameters.AddWithValue("@TxnLineID", tmpDetail.TxnLineID)
                                    SQLcmdfld = SQLcmdfld & "TxnLineID"
                                    SQLcmdval = SQLcmdval & "@TxnLineID"
                                End If

                                ' The group row stores both the ItemRef pair and the ItemGroupRef
                                ' pair, each as independent text columns.
                                If tmpDetail.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", tmpDetail.ItemRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",ItemRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@ItemRef_ListID"
                                End If

                                If tmpDetail.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", tmpDetail.ItemRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",ItemRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@ItemRef_FullName"
                                End If

                                If tmpDetail.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", tmpDetail.ItemGroupRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",ItemGroupRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@ItemGroupRef_ListID"
                                End If

                                If tmpDetail.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", tmpDetail.ItemGroupRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",ItemGroupRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@ItemGroupRef_FullName"
                                End If

                                ' Desc is bracketed and uses @FooDesc, as in item lines.
                                If tmpDetail.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", tmpDetail.Desc)
                                    SQLcmdfld = SQLcmdfld & ",[Desc]"
                                    SQLcmdval = SQLcmdval & ",@FooDesc"
                                End If

                                ' Quantity uses the invariant Decimal parse.
                                If tmpDetail.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(tmpDetail.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    SQLcmdfld = SQLcmdfld & ",Quantity"
                                    SQLcmdval = SQLcmdval & ",@Quantity"
                                End If

                                If tmpDetail.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", tmpDetail.UnitOfMeasure)
                                    SQLcmdfld = SQLcmdfld & ",UnitOfMeasure"
                                    SQLcmdval = SQLcmdval & ",@UnitOfMeasure"
                                End If

                                If tmpDetail.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", tmpDetail.OverrideUOMSetRef_ListID)
                                    SQLcmdfld = SQLcmdfld & ",OverrideUOMSetRef_ListID"
                                    SQLcmdval = SQLcmdval & ",@OverrideUOMSetRef_ListID"
                                End If

                                If tmpDetail.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", tmpDetail.OverrideUOMSetRef_FullName)
                                    SQLcmdfld = SQLcmdfld & ",OverrideUOMSetRef_FullName"
                                    SQLcmdval = SQLcmdval & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' TotalAmount is the group row's only money column. The group
                                ' INSERT has no Cost or Amount columns.
                                If tmpDetail.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(tmpDetail.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    SQLcmdfld = SQLcmdfld & ",TotalAmount"
                                    SQLcmdval = SQLcmdval & ",@TotalAmount"
                                End If

                                'other rets
                                If tmpDetail.CustomField1 <> "" Then
                                    ' The group row has its own fifteen custom text columns, each
                                    ' omitted when empty.
                                    .Parameters.AddWithValue("@CustomField1", tmpDetail.CustomField1)
                                    SQLcmdfld = SQLcmdfld & ",CustomField1"
                                    SQLcmdval = SQLcmdval & ",@CustomField1"
                                End If

                                If tmpDetail.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", tmpDetail.CustomField2)
                                    SQLcmdfld = SQLcmdfld & ",CustomField2"
                                    SQLcmdval = SQLcmdval & ",@CustomField2"
                                End If

                                If tmpDetail.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", tmpDetail.CustomField3)
                                    SQLcmdfld = SQLcmdfld & ",CustomField3"
                                    SQLcmdval = SQLcmdval & ",@CustomField3"
                                End If

                                If tmpDetail.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", tmpDetail.CustomField4)
                                    SQLcmdfld = SQLcmdfld & ",CustomField4"
                                    SQLcmdval = SQLcmdval & ",@CustomField4"
                                End If

                                If tmpDetail.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", tmpDetail.CustomField5)
                                    SQLcmdfld = SQLcmdfld & ",CustomField5"
                                    SQLcmdval = SQLcmdval & ",@CustomField5"
                                End If

                                If tmpDetail.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", tmpDetail.CustomField6)
                                    SQLcmdfld = SQLcmdfld & ",CustomField6"
                                    SQLcmdval = SQLcmdval & ",@CustomField6"
                                End If

                                If tmpDetail.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", tmpDetail.CustomField7)
                                    SQLcmdfld = SQLcmdfld & ",CustomField7"
                                    SQLcmdval = SQLcmdval & ",@CustomField7"
                                End If

                                If tmpDetail.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", tmpDetail.CustomField8)
                                    SQLcmdfld = SQLcmdfld & ",CustomField8"
                                    SQLcmdval = SQLcmdval & ",@CustomField8"
                                End If

                                If tmpDetail.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", tmpDetail.CustomField9)
                                    SQLcmdfld = SQLcmdfld & ",CustomField9"
                                    SQLcmdval = SQLcmdval & ",@CustomField9"
                                End If

                                If tmpDetail.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", tmpDetail.CustomField10)
                                    SQLcmdfld = SQLcmdfld & ",CustomField10"
                                    SQLcmdval = SQLcmdval & ",@CustomField10"
                                End If

                                If tmpDetail.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", tmpDetail.CustomField11)
                                    SQLcmdfld = SQLcmdfld & ",CustomField11"
                                    SQLcmdval = SQLcmdval & ",@CustomField11"
                                End If

                                If tmpDetail.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", tmpDetail.CustomField12)
                                    SQLcmdfld = SQLcmdfld & ",CustomField12"
                                    SQLcmdval = SQLcmdval & ",@CustomField12"
                                End If

                                If tmpDetail.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", tmpDetail.CustomField13)
                                    SQLcmdfld = SQLcmdfld & ",CustomField13"
                                    SQLcmdval = SQLcmdval & ",@CustomField13"
                                End If

                                If tmpDetail.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", tmpDetail.CustomField14)
                                    SQLcmdfld = SQLcmdfld & ",CustomField14"
                                    SQLcmdval = SQLcmdval & ",@CustomField14"
                                End If

                                If tmpDetail.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", tmpDetail.CustomField15)
                                    SQLcmdfld = SQLcmdfld & ",CustomField15"
                                    SQLcmdval = SQLcmdval & ",@CustomField15"
                                End If

                                ' Group rows have PARENT_IDKEY but no GroupPARENT_IDKEY column.
                                ' That column appears on the nested item lines.
                                If tmpDetail.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", tmpDetail.PARENT_IDKEY)
                                    SQLcmdfld = SQLcmdfld & ",PARENT_IDKEY"
                                    SQLcmdval = SQLcmdval & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum for the group row follows the same whole-number rule.
                                If CStr(tmpDetail.SeqNum) = "" Then
                                    'hmm, generator must not support it
                                Else
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(CStr(tmpDetail.SeqNum)))
                                    SQLcmdfld = SQLcmdfld & ",SeqNum"
                                    SQLcmdval = SQLcmdval & ",@SeqNum"
                                End If

                                ' A group with TxnLineID, ItemGroupRef_FullName and TotalAmount
                                ' gives "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_FullName,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_FullName,@TotalAmount )".
                                SQLcmddetail = SQLcmddetail & SQLcmdfld.TrimStart(","c) & " ) " & "VALUES" & " ( " & SQLcmdval.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmddetail
                            End With
                            ' The group row is inserted before its item lines. If this insert
                            ' throws, the Catch also skips the delete and every item line of this
                            ' group.
                            commandAccess.ExecuteNonQuery()

                            'ItemGroupRet has itemLineRetList ItemLineRet
                            DeleteChildRecordFromDB("itemlineret", tmpDetail.TxnLineID)
                            ' These item lines are cleared by the group's TxnLineID, not the
                            ' bill's TxnID, and go into the same itemlineret table as a bill's own
                            ' item lines. They share the group's Try, so the first failing line
                            ' stops the rest of this group. No progress event or cancel check runs
                            ' inside this loop.
                            For Each tmpDetail2 In tmpDetail.itemLineRetList

                                ' The lists are emptied for every nested line, so nothing from the
                                ' group row or the previous nested line carries over.
                                SQLcmdfld = ""
                                SQLcmdval = ""
                                ' Nested lines use the same table and the same column set as a
                                ' bill's direct item lines.
                                SQLcmddetail = "INSERT INTO itemlineret ( "
                                ' commandAccess now refers to the nested command. If anything
                                ' fails, the Catch disposes this command rather than the group's.
                                commandAccess = New OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()

                                    'line item one
                                    If tmpDetail2.TxnLineID <> "" Then
                                        ' This TxnLineID is the nested line's own, distinct from
                                        ' the group's TxnLineID passed to the delete above.
                                        .Parameters.AddWithValue("@TxnLineID", tmpDetail2.TxnLineID)
                                        SQLcmdfld = SQLcmdfld & "TxnLineID"
                                        SQLcmdval = SQLcmdval & "@TxnLineID"
                                    End If

                                    If tmpDetail2.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", tmpDetail2.ItemRef_ListID)
                                        SQLcmdfld = SQLcmdfld & ",ItemRef_ListID"
                                        SQLcmdval = SQLcmdval & ",@ItemRef_ListID"
                                    End If

                                    If tmpDetail2.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", tmpDetail2.ItemRef_FullName)
                                        SQLcmdfld = SQLcmdfld & ",ItemRef_FullName"
                                        SQLcmdval = SQLcmdval & ",@ItemRef_FullName"
                                    End If

                                    If tmpDetail2.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", tmpDetail2.SalesRepRef_ListID)
                                        SQLcmdfld = SQLcmdfld & ",SalesRepRef_ListID"
                                        SQLcmdval = SQLcmdval & ",@SalesRepRef_ListID"
                                    End If

                                    If tmpDetail2.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", tmpDetail2.SalesRepRef_FullName)
                                        SQLcmdfld = SQLcmdfld & ",SalesRepRef_FullName"
                                        SQLcmdval = SQLcmdval & ",@SalesRepRef_FullName"
                                    End If

                                    ' Site, location, serial and lot fields follow the same order
                                    ' as the direct item line block, which keeps the two blocks
                                    ' easy to compare.
                                    If tmpDetail2.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", tmpDetail2.InvSiteRef_ListID)
                                        SQLcmdfld = SQLcmdfld & ",InvSiteRef_ListID"
                                        SQLcmdval = SQLcmdval & ",@InvSiteRef_ListID"
                                    End If

                                    If tmpDetail2.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", tmpDetail2.InvSiteRef_FullName)
                                        SQLcmdfld = SQLcmdfld & ",InvSiteRef_FullName"
                                        SQLcmdval = SQLcmdval & ",@InvSiteRef_FullName"
                                    End If

                                    If tmpDetail2.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", tmpDetail2.InvSiteLocRef_ListID)
                                        SQLcmdfld = SQLcmdfld & ",InvSiteLocRef_ListID"
                                        SQLcmdval = SQLcmdval & ",@InvSiteLocRef_ListID"
                                    End If

                                    If tmpDetail2.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", tmpDetail2.InvSiteLocRef_FullName)
                                        SQLcmdfld = SQLcmdfld & ",InvSiteLocRef_FullName"
                                        SQLcmdval = SQLcmdval & ",@InvSiteLocRef_FullName"
                                    End If

                                    If tmpDetail2.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", tmpDetail2.SerialNumber)
                                        SQLcmdfld = SQLcmdfld & ",SerialNumber"
                                        SQLcmdval = SQLcmdval & ",@SerialNumber"
                                    End If

                                    If tmpDetail2.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", tmpDetail2.LotNumber)
                                        SQLcmdfld = SQLcmdfld & ",LotNumber"
                                        SQLcmdval = SQLcmdval & ",@LotNumber"
                                    End If

                                    If tmpDetail2.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", tmpDetail2.Desc)
                                        SQLcmdfld = SQLcmdfld & ",[Desc]"
                                        SQLcmdval = SQLcmdval & ",@FooDesc"
                                    End If

                                    ' Nested quantities use the invariant Decimal parse.
                                    If tmpDetail2.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(tmpDetail2.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        SQLcmdfld = SQLcmdfld & ",Quantity"
                                        SQLcmdval = SQLcmdval & ",@Quantity"
                                    End If

                                    If tmpDetail2.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", tmpDetail2.UnitOfMeasure)
                                        SQLcmdfld = SQLcmdfld & ",UnitOfMeasure"
                                        SQLcmdval = SQLcmdval & ",@UnitOfMeasure"
                                    End If

                                    If tmpDetail2.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", tmpDetail2.OverrideUOMSetRef_ListID)
                                        SQLcmdfld = SQLcmdfld & ",OverrideUOMSetRef_ListID"
                                        SQLcmdval = SQLcmdval & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If tmpDetail2.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", tmpDetail2.OverrideUOMSetRef_FullName)
                                        SQLcmdfld = SQLcmdfld & ",OverrideUOMSetRef_FullName"
                                        SQLcmdval = SQLcmdval & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    ' Cost and Amount are converted separately, as in direct item
                                    ' lines.
                                    If tmpDetail2.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(tmpDetail2.Cost, Globalization.CultureInfo.InvariantCulture))
                                        SQLcmdfld = SQLcmdfld & ",Cost"
                                        SQLcmdval = SQLcmdval & ",@Cost"
                                    End If

                                    If tmpDetail2.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(tmpDetail2.Amount, Globalization.CultureInfo.InvariantCulture))
                                        SQLcmdfld = SQLcmdfld & ",Amount"
                                        SQLcmdval = SQLcmdval & ",@Amount"
                                    End If

                                    If tmpDetail2.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", tmpDetail2.CustomerRef_ListID)
                                        SQLcmdfld = SQLcmdfld & ",CustomerRef_ListID"
                                        SQLcmdval = SQLcmdval & ",@CustomerRef_ListID"
                                    End If

                                    If tmpDetail2.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", tmpDetail2.CustomerRef_FullName)
                                        SQLcmdfld = SQLcmdfld & ",CustomerRef_FullName"
                                        SQLcmdval = SQLcmdval & ",@CustomerRef_FullName"
                                    End If

                                    If tmpDetail2.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", tmpDetail2.ClassRef_ListID)
                                        SQLcmdfld = SQLcmdfld & ",ClassRef_ListID"
                                        SQLcmdval = SQLcmdval & ",@ClassRef_ListID"
                                    End If

                                    If tmpDetail2.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", tmpDetail2.ClassRef_FullName)
                                        SQLcmdfld = SQLcmdfld & ",ClassRef_FullName"
                                        SQLcmdval = SQLcmdval & ",@ClassRef_FullName"
                                    End If

                                    If tmpDetail2.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", tmpDetail2.SalesTaxCodeRef_ListID)
                                        SQLcmdfld = SQLcmdfld & ",SalesTaxCodeRef_ListID"
                                        SQLcmdval = SQLcmdval & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If tmpDetail2.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", tmpDetail2.SalesTaxCodeRef_FullName)
                                        SQLcmdfld = SQLcmdfld & ",SalesTaxCodeRef_FullName"
                                        SQLcmdval = SQLcmdval & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If tmpDetail2.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", tmpDetail2.BillableStatus)
                                        SQLcmdfld = SQLcmdfld & ",BillableStatus"
                                        SQLcmdval = SQLcmdval & ",@BillableStatus"
                                    End If

                                    ' LinkedTxnID and LinkedTxnLineID are copied as text when set.
                                    If tmpDetail2.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", tmpDetail2.LinkedTxnID)
                                        SQLcmdfld = SQLcmdfld & ",LinkedTxnID"
                                        SQLcmdval = SQLcmdval & ",@LinkedTxnID"
                                    End If

                                    If tmpDetail2.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", tmpDetail2.LinkedTxnLineID)
                                        SQLcmdfld = SQLcmdfld & ",LinkedTxnLineID"
                                        SQLcmdval = SQLcmdval & ",@LinkedTxnLineID"
                                    End If

                                    'other rets

                                    If tmpDetail2.CustomField1 <> "" Then
                                        ' The nested line's custom fields are written under the
                                        ' same empty-means-omitted rule.
                                        .Parameters.AddWithValue("@CustomField1", tmpDetail2.CustomField1)
                                        SQLcmdfld = SQLcmdfld & ",CustomField1"
                                        SQLcmdval = SQLcmdval & ",@CustomField1"
                                    End If

                                    If tmpDetail2.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", tmpDetail2.CustomField2)
                                        SQLcmdfld = SQLcmdfld & ",CustomField2"
                                        SQLcmdval = SQLcmdval & ",@CustomField2"
                                    End If

                                    If tmpDetail2.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", tmpDetail2.CustomField3)
                                        SQLcmdfld = SQLcmdfld & ",CustomField3"
                                        SQLcmdval = SQLcmdval & ",@CustomField3"
                                    End If

                                    If tmpDetail2.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", tmpDetail2.CustomField4)
                                        SQLcmdfld = SQLcmdfld & ",CustomField4"
                                        SQLcmdval = SQLcmdval & ",@CustomField4"
                                    End If

                                    If tmpDetail2.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", tmpDetail2.CustomField5)
                                        SQLcmdfld = SQLcmdfld & ",CustomField5"
                                        SQLcmdval = SQLcmdval & ",@CustomField5"
                                    End If

                                    If tmpDetail2.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", tmpDetail2.CustomField6)
                                        SQLcmdfld = SQLcmdfld & ",CustomField6"
                                        SQLcmdval = SQLcmdval & ",@CustomField6"
                                    End If

                                    If tmpDetail2.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", tmpDetail2.CustomField7)
                                        SQLcmdfld = SQLcmdfld & ",CustomField7"
                                        SQLcmdval = SQLcmdval & ",@CustomField7"
                                    End If

                                    If tmpDetail2.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", tmpDetail2.CustomField8)
                                        SQLcmdfld = SQLcmdfld & ",CustomField8"
                                        SQLcmdval = SQLcmdval & ",@CustomField8"
                                    End If

                                    If tmpDetail2.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", tmpDetail2.CustomField9)
                                        SQLcmdfld = SQLcmdfld & ",CustomField9"
                                        SQLcmdval = SQLcmdval & ",@CustomField9"
                                    End If

                                    If tmpDetail2.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", tmpDetail2.CustomField10)
                                        SQLcmdfld = SQLcmdfld & ",CustomField10"
                                        SQLcmdval = SQLcmdval & ",@CustomField10"
                                    End If

                                    If tmpDetail2.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", tmpDetail2.CustomField11)
                                        SQLcmdfld = SQLcmdfld & ",CustomField11"
                                        SQLcmdval = SQLcmdval & ",@CustomField11"
                                    End If

                                    If tmpDetail2.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", tmpDetail2.CustomField12)
                                        SQLcmdfld = SQLcmdfld & ",CustomField12"
                                        SQLcmdval = SQLcmdval & ",@CustomField12"
                                    End If

                                    If tmpDetail2.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", tmpDetail2.CustomField13)
                                        SQLcmdfld = SQLcmdfld & ",CustomField13"
                                        SQLcmdval = SQLcmdval & ",@CustomField13"
                                    End If

                                    If tmpDetail2.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", tmpDetail2.CustomField14)
                                        SQLcmdfld = SQLcmdfld & ",CustomField14"
                                        SQLcmdval = SQLcmdval & ",@CustomField14"
                                    End If

                                    If tmpDetail2.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", tmpDetail2.CustomField15)
                                        SQLcmdfld = SQLcmdfld & ",CustomField15"
                                        SQLcmdval = SQLcmdval & ",@CustomField15"
                                    End If

                                    ' PARENT_IDKEY and GroupPARENT_IDKEY come from the nested line
                                    ' itself. This code does not copy them from the group row.
                                    If tmpDetail2.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", tmpDetail2.PARENT_IDKEY)
                                        SQLcmdfld = SQLcmdfld & ",PARENT_IDKEY"
                                        SQLcmdval = SQLcmdval & ",@PARENT_IDKEY"
                                    End If

                                    If tmpDetail2.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", tmpDetail2.GroupPARENT_IDKEY)
                                        SQLcmdfld = SQLcmdfld & ",GroupPARENT_IDKEY"
                                        SQLcmdval = SQLcmdval & ",@GroupPARENT_IDKEY"
                                    End If

                                    ' SeqNum handling matches the other passes and accepts
                                    ' whole-number text only.
                                    If CStr(tmpDetail2.SeqNum) = "" Then
                                        'hmm, generator must not support it
                                    Else
                                        .Parameters.AddWithValue("@SeqNum", Int32.Parse(CStr(tmpDetail2.SeqNum)))
                                        SQLcmdfld = SQLcmdfld & ",SeqNum"
                                        SQLcmdval = SQLcmdval & ",@SeqNum"
                                    End If

                                    ' A nested line with only TxnLineID and Amount set gives
                                    ' "INSERT INTO itemlineret ( TxnLineID,Amount ) VALUES (
                                    ' @TxnLineID,@Amount )".
                                    SQLcmddetail = SQLcmddetail & SQLcmdfld.TrimStart(","c) & " ) " & "VALUES" & " ( " & SQLcmdval.TrimStart(","c) & " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = SQLcmddetail
                                End With
                                ' Each nested line executes as soon as it is built, so lines
                                ' before a failure are already stored.
                                commandAccess.ExecuteNonQuery()

                            Next 'ItemLineRet

                        Catch ex As Exception
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            ' SQLcmddetail holds the last statement built. That may be a nested
                            ' item line rather than the group row, while the error is recorded
                            ' under the group's TxnLineID.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & tmpDetail.TxnLineID & ". " & SQLcmddetail & " " & ex.Message, gMyName, False)
                            ' The failure is filed under "ItemGroupLine" even when a nested item
                            ' line caused it.
                            NewError("ItemGroupLine", "Populating Access", ex.Message, tmpDetail.TxnLineID)
                        End Try
                    Next
                Else
                    ' A bill with no group lines gets only the itemgrouplineret delete, passed its
                    ' TxnID. This is the last step the method takes.
                    DeleteChildRecordFromDB("itemgrouplineret", tmpBill.TxnID)
                End If
            Next

        End If

    End Sub
#End Region

End Class
