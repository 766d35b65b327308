#Region "Imports"
Imports System.Data.SqlClient
Imports System.Globalization
#End Region

Partial Public Class ItemReceipts

#Region "QuickBooks SQL Database"

    ''' <summary>
    ''' Writes each receipt in _itemReceipList to itemreceipt, updating the row when its TxnID
    ''' already exists and inserting it otherwise. When gSupportSubTablesPopulate is on, it then
    ''' replaces the linked-transaction, expense-line, item-line and group-line rows. Last, it
    ''' writes one items row per receipt. Errors are logged per receipt and do not stop the batch. A
    ''' cancel stops everything that remains.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _itemReceipList As List(Of ItemReceipt))

        ' These four strings are shared by every statement in the method and are reassigned before
        ' each use. commandUpdate also holds insert text, and the catch blocks log it.
        Dim commandText$ = ""
        ' commandUpdate is the one string the catch blocks log, so whatever text it holds when an
        ' exception is thrown is what appears in the error log. The header pass empties it at the
        ' start of each receipt. The child and index passes overwrite it with a new INSERT prefix
        ' for each statement, so it never carries text across statements within one receipt.
        Dim commandUpdate$ = ""
        ' commandInsert gathers the column names of the INSERT being built, each after the first
        ' preceded by a comma. It is joined to commandUpdate only when the statement is complete,
        ' together with commandValue. The two must grow in step: every column name appended here
        ' has exactly one matching placeholder appended to commandValue in the same If block.
        Dim commandInsert$ = ""
        ' commandValue holds the parameter placeholders in the same order as the column names in
        ' commandInsert. SQL Server pairs columns and values by position, so a placeholder
        ' appended out of order would store a value in the wrong column with no error, as long as
        ' the types convert.
        Dim commandValue$ = ""
        ' rowCount is declared once for the whole method, not per receipt. It starts at 0, so a
        ' receipt that reaches the test below without a check having run goes to the insert
        ' branch.
        Dim rowCount As Object = 0
        ' failedReceipts collects the receipts whose header statement, existence check or event
        ' handling threw in the first loop. Only the index pass at the end of the method reads it.
        ' The four child passes do not consult it.
        Dim failedReceipts As New List(Of ItemReceipt)

        ' The outer Try has an empty Finally and no Catch, so it handles nothing itself. Any
        ' exception that escapes the inner Try blocks leaves the method at once, and the later
        ' passes then do not run for any receipt. One example is a DeleteChildRecordFromDB call in
        ' an Else branch of the child passes.
        Try

            ' The header pass visits receipts in list order. With an empty list every loop in the
            ' method runs zero times, so nothing is sent and no status, record or cancel event is
            ' raised. When two receipts share a TxnID and the existence check runs, the first is
            ' inserted and the second then finds that row and updates it.
            For Each item As ItemReceipt In _itemReceipList

                ' Everything for one receipt header sits inside this Try, including the cancel
                ' check, the event raises and the existence query. An exception from any of them
                ' is caught below and only marks this receipt as failed. That includes an
                ' exception thrown by a StatusEvent or RecordEvent handler.
                Try

                    ' gCancel is checked once per receipt, before anything is sent for it. Exit
                    ' Sub ends the whole method, so the child-table and index passes are skipped
                    ' for every receipt. No SqlTransaction is attached to these commands, so rows
                    ' already written stay in the database.
                    If gCancel = True Then
                        ' CancelEvent is raised before leaving, so listeners are notified exactly
                        ' once for this pass.
                        RaiseEvent CancelEvent()
                        ' Receipts later in the list are neither counted in gRecordSent nor added
                        ' to failedReceipts, because the method returns before it reaches them.
                        Exit Sub
                    End If

                    ' gRecordSent counts attempts, not successes. It rises before the statement
                    ' runs, so a receipt that then fails is still counted. gRowsUpdated and
                    ' gRowsAdded count only completed statements.
                    gRecordSent += 1
                    ' commandUpdate is emptied before the existence check. If the check or an
                    ' event handler then throws, the log line shows no SQL text instead of the
                    ' previous receipt's statement.
                    commandUpdate = ""

                    ' The status text is raised again for every receipt, before the existence
                    ' check runs.
                    RaiseEvent StatusEvent("Sending to database: ItemReceipt")
                    ' gRecordSent has already been incremented, so when it starts a run at 0 the
                    ' first receipt reports 1. gtotalRecord is only read in this method, never
                    ' changed.
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                    ' The existence check runs only when gSupportUserDataField is True,
                    ' gAppendData is empty or a refresh is writing. Or here evaluates both sides.
                    If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then

                        ' The lookup matches on TxnID alone. Because a Nothing TxnID is sent as an
                        ' empty string, such a receipt is compared against stored rows whose TxnID
                        ' is empty.
                        commandText = "SELECT COUNT(*) FROM itemreceipt WHERE TxnID = @TxnID"
                        ' commandSQL and oConnSQL are not declared here. Every statement creates a
                        ' fresh SqlCommand on oConnSQL, and nothing in this method opens or closes
                        ' that connection.
                        commandSQL = New SqlCommand(commandText, oConnSQL)
                        ' If() turns a Nothing TxnID into an empty string. AddWithValue with a
                        ' Nothing value leaves the parameter without a value, and SqlClient then
                        ' rejects the command because the parameter was not supplied.
                        commandSQL.Parameters.AddWithValue("@TxnID", If(item.TxnID, ""))
                        ' COUNT(*) always yields an integer and never NULL, so rowCount holds a
                        ' number after this call. When the condition above is False this line is
                        ' skipped. rowCount then keeps the count from the latest receipt for which
                        ' the query did run, or 0 if none has.
                        rowCount = commandSQL.ExecuteScalar()
                        ' The command is disposed as soon as the scalar has been read. Disposing a
                        ' SqlCommand does not close its connection, so oConnSQL stays available
                        ' for the statements that follow.
                        commandSQL.Dispose()

                    End If

                    ' ExecuteScalar returns Object, which is why rowCount is typed Object. This
                    ' comparison converts it at run time, which relies on late binding being
                    ' allowed in this file. A count above zero means an existing row, so the
                    ' receipt is updated; zero sends it to the insert branch.
                    If rowCount > 0 Then

                        ' The prefix ends in "Set " with a trailing space. The Replace call
                        ' further down searches for exactly "UPDATE itemreceipt Set ,", so this
                        ' prefix and that search string have to be changed together.
                        commandUpdate = "UPDATE itemreceipt Set "

                        ' The new command has no text and no connection at this point. Both are
                        ' assigned only after the full SET list is known, at the end of the With
                        ' block.
                        commandSQL = New SqlCommand()
                        With commandSQL

                            ' A freshly created SqlCommand has an empty parameter collection, so
                            ' Clear removes nothing here. Each parameter that follows is added at
                            ' most once per statement.
                            .Parameters.Clear()

                            ' In the update, each column is set only when its source string is
                            ' non-empty. An empty value leaves the stored column as it is rather
                            ' than clearing it. In VB, a Nothing string compares equal to "", so
                            ' Nothing and "" both count as absent here.
                            If item.TimeCreated <> "" Then
                                ' Convert.ToDateTime parses with the current culture. A date
                                ' string in a format that culture does not accept throws
                                ' FormatException, which sends this receipt to the catch below.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(item.TimeCreated))
                                ' TimeCreated is the only SET entry written without a leading
                                ' comma, and every later entry supplies its own. Keep it first in
                                ' this list.
                                commandUpdate &= "TimeCreated=@TimeCreated"
                            End If

                            ' The update is sent only after the whole SET list has been built. A
                            ' receipt whose TimeCreated parses but whose TimeModified does not
                            ' therefore still fails as a whole, and nothing is written for its
                            ' header.
                            If item.TimeModified <> "" Then
                                ' Convert.ToDateTime turns a string that carries a time-zone
                                ' offset into local time. The stored value then reflects the
                                ' machine's zone rather than the offset in the text.
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(item.TimeModified))
                                commandUpdate &= ",TimeModified=@TimeModified"
                            End If

                            ' EditSequence is passed through as text with no conversion, so any
                            ' non-empty value is accepted here and only the column type can reject
                            ' it.
                            If item.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", item.EditSequence)
                                commandUpdate &= ",EditSequence=@EditSequence"
                            End If

                            ' TxnNumber is the only header field converted to Integer. The others
                            ' are sent as strings, or converted to DateTime (the two time stamps
                            ' and TxnDate), to Decimal (the three amounts and the rate) or to
                            ' Boolean (IsTaxIncluded).
                            If item.TxnNumber <> "" Then
                                ' Integer.Parse throws on text that is not a whole number, or that
                                ' lies outside -2147483648 to 2147483647. The per-receipt catch
                                ' then logs the error, and this receipt is neither inserted nor
                                ' updated.
                                .Parameters.AddWithValue("@TxnNumber", Integer.Parse(item.TxnNumber))
                                commandUpdate &= ",TxnNumber=@TxnNumber"
                            End If

                            ' Reference fields are passed to AddWithValue as strings, so each
                            ' parameter is typed as nvarchar and SQL Server converts it to the
                            ' column's type when the row is written.
                            If item.VendorRef_ListID <> "" Then
                                .Parameters.AddWithValue("@VendorRef_ListID", item.VendorRef_ListID)
                                commandUpdate &= ",VendorRef_ListID=@VendorRef_ListID"
                            End If

                            ' The ListID and FullName of one reference are set independently. If
                            ' only FullName is non-empty, the stored ListID is left as it was and
                            ' the row may then hold a name and an identifier from different
                            ' sources.
                            If item.VendorRef_FullName <> "" Then
                                .Parameters.AddWithValue("@VendorRef_FullName", item.VendorRef_FullName)
                                commandUpdate &= ",VendorRef_FullName=@VendorRef_FullName"
                            End If

                            If item.APAccountRef_ListID <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_ListID", item.APAccountRef_ListID)
                                commandUpdate &= ",APAccountRef_ListID=@APAccountRef_ListID"
                            End If

                            If item.APAccountRef_FullName <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_FullName", item.APAccountRef_FullName)
                                commandUpdate &= ",APAccountRef_FullName=@APAccountRef_FullName"
                            End If

                            ' TxnDate goes through the same current-culture Convert.ToDateTime as
                            ' the two time stamps. A date string accepted on one machine may
                            ' therefore fail on a machine with another culture.
                            If item.TxnDate <> "" Then
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(item.TxnDate))
                                commandUpdate &= ",TxnDate=@TxnDate"
                            End If

                            If item.TotalAmount <> "" Then
                                ' Convert.ToDecimal parses with the invariant culture, so a dot is
                                ' always the decimal mark and "1,234.50" reads as 1234.50 on any
                                ' machine.
                                .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(item.TotalAmount, CultureInfo.InvariantCulture))
                                commandUpdate &= ",TotalAmount=@TotalAmount"
                            End If

                            ' The currency fields follow the same empty-means-keep rule. A receipt
                            ' with no currency information never clears a currency stored for that
                            ' TxnID earlier.
                            If item.CurrencyRef_ListID <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_ListID", item.CurrencyRef_ListID)
                                commandUpdate &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                            End If

                            If item.CurrencyRef_FullName <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_FullName", item.CurrencyRef_FullName)
                                commandUpdate &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                            End If

                            If item.LiabilityAccountRef_ListID <> "" Then
                                .Parameters.AddWithValue("@LiabilityAccountRef_ListID", item.LiabilityAccountRef_ListID)
                                commandUpdate &= ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"
                            End If

                            If item.LiabilityAccountRef_FullName <> "" Then
                                .Parameters.AddWithValue("@LiabilityAccountRef_FullName", item.LiabilityAccountRef_FullName)
                                commandUpdate &= ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"
                            End If

                            If item.ExchangeRate <> "" Then
                                ' The exchange rate is parsed as Decimal with the invariant culture.
                                .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(item.ExchangeRate, CultureInfo.InvariantCulture))
                                commandUpdate &= ",ExchangeRate=@ExchangeRate"
                            End If

                            ' TotalAmountInHomeCurrency is parsed on its own. It is not derived
                            ' here from TotalAmount and ExchangeRate, so the three stored numbers
                            ' are exactly what the receipt supplied, whether or not they agree.
                            If item.TotalAmountInHomeCurrency <> "" Then
                                .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(item.TotalAmountInHomeCurrency, CultureInfo.InvariantCulture))
                                commandUpdate &= ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                            End If

                            ' RefNumber is kept as text, so leading zeros and letters are stored
                            ' unchanged. For example, "007A" stays "007A".
                            If item.RefNumber <> "" Then
                                .Parameters.AddWithValue("@RefNumber", item.RefNumber)
                                commandUpdate &= ",RefNumber=@RefNumber"
                            End If

                            If item.Memo <> "" Then
                                ' The parameter is @FooMemo while the column is [Memo]. The same
                                ' pairing is used in every statement in this method. The parameter
                                ' name in AddWithValue and in the SQL text must match exactly, or
                                ' SqlClient reports an undeclared variable.
                                .Parameters.AddWithValue("@FooMemo", item.Memo)
                                commandUpdate &= ",[Memo]=@FooMemo"
                            End If

                            If item.IsTaxIncluded <> "" Then
                                ' Convert.ToBoolean accepts only "True" or "False" in any letter
                                ' case, with surrounding white space allowed. Any other text, such
                                ' as "1" or "yes", throws and fails the whole receipt.
                                .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(item.IsTaxIncluded))
                                commandUpdate &= ",IsTaxIncluded=@IsTaxIncluded"
                            End If

                            ' The sales tax code pair is written like the other reference pairs:
                            ' each half only when non-empty, and each independently of the other.
                            If item.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", item.SalesTaxCodeRef_ListID)
                                commandUpdate &= ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                            End If

                            If item.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", item.SalesTaxCodeRef_FullName)
                                commandUpdate &= ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                            End If

                            ' On update, an empty custom field keeps its stored value, so a custom
                            ' field cleared at the source stays filled here.
                            If item.CustomField1 <> "" Then
                                .Parameters.AddWithValue("@CustomField1", item.CustomField1)
                                commandUpdate &= ",CustomField1=@CustomField1"
                            End If

                            If item.CustomField2 <> "" Then
                                .Parameters.AddWithValue("@CustomField2", item.CustomField2)
                                commandUpdate &= ",CustomField2=@CustomField2"
                            End If

                            If item.CustomField3 <> "" Then
                                .Parameters.AddWithValue("@CustomField3", item.CustomField3)
                                commandUpdate &= ",CustomField3=@CustomField3"
                            End If

                            If item.CustomField4 <> "" Then
                                .Parameters.AddWithValue("@CustomField4", item.CustomField4)
                                commandUpdate &= ",CustomField4=@CustomField4"
                            End If

                            If item.CustomField5 <> "" Then
                                .Parameters.AddWithValue("@CustomField5", item.CustomField5)
                                commandUpdate &= ",CustomField5=@CustomField5"
                            End If

                            If item.CustomField6 <> "" Then
                                .Parameters.AddWithValue("@CustomField6", item.CustomField6)
                                commandUpdate &= ",CustomField6=@CustomField6"
                            End If

                            If item.CustomField7 <> "" Then
                                .Parameters.AddWithValue("@CustomField7", item.CustomField7)
                                commandUpdate &= ",CustomField7=@CustomField7"
                            End If

                            If item.CustomField8 <> "" Then
                                .Parameters.AddWithValue("@CustomField8", item.CustomField8)
                                commandUpdate &= ",CustomField8=@CustomField8"
                            End If

                            If item.CustomField9 <> "" Then
                                .Parameters.AddWithValue("@CustomField9", item.CustomField9)
                                commandUpdate &= ",CustomField9=@CustomField9"
                            End If

                            If item.CustomField10 <> "" Then
                                .Parameters.AddWithValue("@CustomField10", item.CustomField10)
                                commandUpdate &= ",CustomField10=@CustomField10"
                            End If

                            If item.CustomField11 <> "" Then
                                .Parameters.AddWithValue("@CustomField11", item.CustomField11)
                                commandUpdate &= ",CustomField11=@CustomField11"
                            End If

                            If item.CustomField12 <> "" Then
                                .Parameters.AddWithValue("@CustomField12", item.CustomField12)
                                commandUpdate &= ",CustomField12=@CustomField12"
                            End If

                            If item.CustomField13 <> "" Then
                                .Parameters.AddWithValue("@CustomField13", item.CustomField13)
                                commandUpdate &= ",CustomField13=@CustomField13"
                            End If

                            If item.CustomField14 <> "" Then
                                .Parameters.AddWithValue("@CustomField14", item.CustomField14)
                                commandUpdate &= ",CustomField14=@CustomField14"
                            End If

                            If item.CustomField15 <> "" Then
                                .Parameters.AddWithValue("@CustomField15", item.CustomField15)
                                commandUpdate &= ",CustomField15=@CustomField15"
                            End If

                            ' ExternalGUID is passed as a string, not as a Guid, so no format
                            ' check happens in this method. SQL Server converts or rejects the
                            ' text according to the column type.
                            If item.ExternalGUID <> "" Then
                                .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                                commandUpdate &= ",ExternalGUID=@ExternalGUID"
                            End If

                            ' LSData is written on every update, always as an empty string,
                            ' whatever the receipt holds. The insert branch never names LSData, so
                            ' new rows get the column's table default.
                            .Parameters.AddWithValue("@LSData", "")
                            commandUpdate &= ",LSData=@LSData"
                            ' The Replace removes the comma that follows "Set" when TimeCreated
                            ' was empty. With only RefNumber set, the text reads "UPDATE
                            ' itemreceipt Set ,RefNumber=@RefNumber,LSData=@LSData" before this
                            ' line and "UPDATE itemreceipt Set
                            ' RefNumber=@RefNumber,LSData=@LSData" after it. When TimeCreated is
                            ' present the search string is not found and nothing changes.
                            commandUpdate = commandUpdate.Replace("UPDATE itemreceipt Set ,", "UPDATE itemreceipt Set ")

                            ' UserData is set only when non-empty, so a blank UserData keeps
                            ' whatever was stored earlier.
                            If item.UserData <> "" Then
                                ' UserData is appended after the Replace, so it always carries its
                                ' own leading comma. That is correct here because LSData is
                                ' already in the list in front of it.
                                .Parameters.AddWithValue("@UserData", item.UserData)
                                commandUpdate &= ",UserData=@UserData"
                            End If

                            ' The WHERE clause is appended last, after all SET entries. Its @TxnID
                            ' parameter is added here and not at the top, so the SET list cannot
                            ' reuse that name.
                            .Parameters.AddWithValue("@TxnID", If(item.TxnID, ""))
                            ' Worked example: with TimeCreated, RefNumber and TxnID set and
                            ' everything else empty, the text becomes "UPDATE itemreceipt Set
                            ' TimeCreated=@TimeCreated,RefNumber=@RefNumber,LSData=@LSData
                            ' WHERE TxnID=@TxnID".
                            commandUpdate &= " WHERE TxnID=@TxnID"

                            ' The connection and the text are set after all parameters have been
                            ' added. The text is final only once the last optional column has been
                            ' appended.
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            ' CommandText takes the string as it stands now. Later changes to
                            ' commandUpdate do not reach the command, because VB strings are
                            ' immutable and the concatenations below create new strings.
                            .CommandText = commandUpdate

                        End With
                        ' The update runs whether or not any column after TimeCreated was set,
                        ' because LSData is always in the SET list.
                        commandSQL.ExecuteNonQuery()
                        ' Dispose runs here only on the success path. If ExecuteNonQuery throws,
                        ' control jumps to the catch below, which disposes commandSQL instead.
                        commandSQL.Dispose()
                        ' gRowsUpdated counts statements that completed, not rows changed. It
                        ' rises by 1 even if the WHERE clause matched no row.
                        gRowsUpdated += 1

                    Else

                        ' commandInsert and commandValue are shared across the whole method. They
                        ' must be emptied before each statement, or the previous statement's
                        ' columns would be carried into this one.
                        commandInsert = ""
                        commandValue = ""
                        ' commandUpdate now holds only the INSERT prefix. The column list and the
                        ' value list are joined onto it after every field has been checked, so a
                        ' conversion error before that point leaves just this prefix for the log.
                        commandUpdate = "INSERT INTO itemreceipt ( "

                        commandSQL = New SqlCommand()
                        With commandSQL

                            .Parameters.Clear()

                            ' TxnID is the only insert column written without a leading comma, and
                            ' every later column adds its own. It must stay first, both in the
                            ' column list and in the value list.
                            If item.TxnID <> "" Then
                                ' Unlike the existence check, the insert adds @TxnID only when
                                ' TxnID is non-empty, and it passes the string itself rather than
                                ' a substitute.
                                .Parameters.AddWithValue("@TxnID", item.TxnID)
                                commandInsert &= "TxnID"
                                commandValue &= "@TxnID"
                            End If

                            ' The insert converts the same fields in the same way as the update. A
                            ' receipt whose values fail conversion therefore fails in either
                            ' branch, whether or not a row for its TxnID already exists.
                            If item.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(item.TimeCreated))
                                commandInsert &= ",TimeCreated"
                                commandValue &= ",@TimeCreated"
                            End If

                            If item.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(item.TimeModified))
                                commandInsert &= ",TimeModified"
                                commandValue &= ",@TimeModified"
                            End If

                            If item.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", item.EditSequence)
                                commandInsert &= ",EditSequence"
                                commandValue &= ",@EditSequence"
                            End If

                            ' As in the update branch, Integer.Parse accepts optional surrounding
                            ' white space and a leading sign, but no decimal point. "12" is stored
                            ' as 12, while "12.0" throws.
                            If item.TxnNumber <> "" Then
                                .Parameters.AddWithValue("@TxnNumber", Integer.Parse(item.TxnNumber))
                                commandInsert &= ",TxnNumber"
                                commandValue &= ",@TxnNumber"
                            End If

                            If item.VendorRef_ListID <> "" Then
                                .Parameters.AddWithValue("@VendorRef_ListID", item.VendorRef_ListID)
                                commandInsert &= ",VendorRef_ListID"
                                commandValue &= ",@VendorRef_ListID"
                            End If

                            If item.VendorRef_FullName <> "" Then
                                .Parameters.AddWithValue("@VendorRef_FullName", item.VendorRef_FullName)
                                commandInsert &= ",VendorRef_FullName"
                                commandValue &= ",@VendorRef_FullName"
                            End If

                            If item.APAccountRef_ListID <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_ListID", item.APAccountRef_ListID)
                                commandInsert &= ",APAccountRef_ListID"
                                commandValue &= ",@APAccountRef_ListID"
                            End If

                            If item.APAccountRef_FullName <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_FullName", item.APAccountRef_FullName)
                                commandInsert &= ",APAccountRef_FullName"
                                commandValue &= ",@APAccountRef_FullName"
                            End If

                            If item.TxnDate <> "" Then
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(item.TxnDate))
                                commandInsert &= ",TxnDate"
                                commandValue &= ",@TxnDate"
                            End If

                            ' All conversions happen while the statement is being built, before
                            ' anything is sent. A parse failure here therefore means no INSERT is
                            ' attempted for this receipt, and gRowsAdded is unchanged.
                            If item.TotalAmount <> "" Then
                                .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(item.TotalAmount, CultureInfo.InvariantCulture))
                                commandInsert &= ",TotalAmount"
                                commandValue &= ",@TotalAmount"
                            End If

                            If item.CurrencyRef_ListID <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_ListID", item.CurrencyRef_ListID)
                                commandInsert &= ",CurrencyRef_ListID"
                                commandValue &= ",@CurrencyRef_ListID"
                            End If

                            If item.CurrencyRef_FullName <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_FullName", item.CurrencyRef_FullName)
                                commandInsert &= ",CurrencyRef_FullName"
                                commandValue &= ",@CurrencyRef_FullName"
                            End If

                            If item.LiabilityAccountRef_ListID <> "" Then
                                .Parameters.AddWithValue("@LiabilityAccountRef_ListID", item.LiabilityAccountRef_ListID)
                                commandInsert &= ",LiabilityAccountRef_ListID"
                                commandValue &= ",@LiabilityAccountRef_ListID"
                            End If

                            If item.LiabilityAccountRef_FullName <> "" Then
                                .Parameters.AddWithValue("@LiabilityAccountRef_FullName", item.LiabilityAccountRef_FullName)
                                commandInsert &= ",LiabilityAccountRef_FullName"
                                commandValue &= ",@LiabilityAccountRef_FullName"
                            End If

                            If item.ExchangeRate <> "" Then
                                .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(item.ExchangeRate, CultureInfo.InvariantCulture))
                                commandInsert &= ",ExchangeRate"
                                commandValue &= ",@ExchangeRate"
                            End If

                            If item.TotalAmountInHomeCurrency <> "" Then
                                .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(item.TotalAmountInHomeCurrency, CultureInfo.InvariantCulture))
                                commandInsert &= ",TotalAmountInHomeCurrency"
                                commandValue &= ",@TotalAmountInHomeCurrency"
                            End If

                            If item.RefNumber <> "" Then
                                .Parameters.AddWithValue("@RefNumber", item.RefNumber)
                                commandInsert &= ",RefNumber"
                                commandValue &= ",@RefNumber"
                            End If

                            ' The insert uses the same @FooMemo placeholder and bracketed [Memo]
                            ' column as the update, so both branches keep the parameter and the
                            ' SQL text in agreement.
                            If item.Memo <> "" Then
                                .Parameters.AddWithValue("@FooMemo", item.Memo)
                                commandInsert &= ",[Memo]"
                                commandValue &= ",@FooMemo"
                            End If

                            ' The Boolean is converted before sending, so the column receives a
                            ' real True or False value. The text "True" or "False" is never sent
                            ' as is.
                            If item.IsTaxIncluded <> "" Then
                                .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(item.IsTaxIncluded))
                                commandInsert &= ",IsTaxIncluded"
                                commandValue &= ",@IsTaxIncluded"
                            End If

                            If item.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", item.SalesTaxCodeRef_ListID)
                                commandInsert &= ",SalesTaxCodeRef_ListID"
                                commandValue &= ",@SalesTaxCodeRef_ListID"
                            End If

                            If item.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", item.SalesTaxCodeRef_FullName)
                                commandInsert &= ",SalesTaxCodeRef_FullName"
                                commandValue &= ",@SalesTaxCodeRef_FullName"
                            End If

                            ' ExternalGUID comes before the custom fields here but after them in
                            ' the update. Column order within a list does not matter, as long as
                            ' each column name and its placeholder are appended in the same If
                            ' block.
                            If item.ExternalGUID <> "" Then
                                .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                                commandInsert &= ",ExternalGUID"
                                commandValue &= ",@ExternalGUID"
                            End If


                            ' On insert, only non-empty custom fields are named, so the rest take
                            ' their table defaults.
                            If item.CustomField1 <> "" Then
                                .Parameters.AddWithValue("@CustomField1", item.CustomField1)
                                commandInsert &= ",CustomField1"
                                commandValue &= ",@CustomField1"
                            End If

                            If item.CustomField2 <> "" Then
                                .Parameters.AddWithValue("@CustomField2", item.CustomField2)
                                commandInsert &= ",CustomField2"
                                commandValue &= ",@CustomField2"
                            End If

                            If item.CustomField3 <> "" Then
                                .Parameters.AddWithValue("@CustomField3", item.CustomField3)
                                commandInsert &= ",CustomField3"
                                commandValue &= ",@CustomField3"
                            End If

                            If item.CustomField4 <> "" Then
                                .Parameters.AddWithValue("@CustomField4", item.CustomField4)
                                commandInsert &= ",CustomField4"
                                commandValue &= ",@CustomField4"
                            End If

                            If item.CustomField5 <> "" Then
                                .Parameters.AddWithValue("@CustomField5", item.CustomField5)
                                commandInsert &= ",CustomField5"
                                commandValue &= ",@CustomField5"
                            End If

                            If item.CustomField6 <> "" Then
                                .Parameters.AddWithValue("@CustomField6", item.CustomField6)
                                commandInsert &= ",CustomField6"
                                commandValue &= ",@CustomField6"
                            End If

                            If item.CustomField7 <> "" Then
                                .Parameters.AddWithValue("@CustomField7", item.CustomField7)
                                commandInsert &= ",CustomField7"
                                commandValue &= ",@CustomField7"
                            End If

                            If item.CustomField8 <> "" Then
                                .Parameters.AddWithValue("@CustomField8", item.CustomField8)
                                commandInsert &= ",CustomField8"
                                commandValue &= ",@CustomField8"
                            End If

                            If item.CustomField9 <> "" Then
                                .Parameters.AddWithValue("@CustomField9", item.CustomField9)
                                commandInsert &= ",CustomField9"
                                commandValue &= ",@CustomField9"
                            End If

                            If item.CustomField10 <> "" Then
                                .Parameters.AddWithValue("@CustomField10", item.CustomField10)
                                commandInsert &= ",CustomField10"
                                commandValue &= ",@CustomField10"
                            End If

                            If item.CustomField11 <> "" Then
                                .Parameters.AddWithValue("@CustomField11", item.CustomField11)
                                commandInsert &= ",CustomField11"
                                commandValue &= ",@CustomField11"
                            End If

                            If item.CustomField12 <> "" Then
                                .Parameters.AddWithValue("@CustomField12", item.CustomField12)
                                commandInsert &= ",CustomField12"
                                commandValue &= ",@CustomField12"
                            End If

                            If item.CustomField13 <> "" Then
                                .Parameters.AddWithValue("@CustomField13", item.CustomField13)
                                commandInsert &= ",CustomField13"
                                commandValue &= ",@CustomField13"
                            End If

                            If item.CustomField14 <> "" Then
                                .Parameters.AddWithValue("@CustomField14", item.CustomField14)
                                commandInsert &= ",CustomField14"
                                commandValue &= ",@CustomField14"
                            End If

                            If item.CustomField15 <> "" Then
                                .Parameters.AddWithValue("@CustomField15", item.CustomField15)
                                commandInsert &= ",CustomField15"
                                commandValue &= ",@CustomField15"
                            End If

                            ' UserData is named only when non-empty. A new row without UserData
                            ' gets the column's table default, which the update branch later
                            ' preserves because it also skips an empty UserData.
                            If item.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", item.UserData)
                                commandInsert &= ",UserData"
                                commandValue &= ",@UserData"
                            End If

                            ' Worked example: a receipt with only TxnID, TimeCreated and
                            ' TotalAmount set gives "INSERT INTO itemreceipt (
                            ' TxnID,TimeCreated,TotalAmount ) VALUES (
                            ' @TxnID,@TimeCreated,@TotalAmount )". Columns left out receive their
                            ' table defaults.
                            commandUpdate &= commandInsert & " ) " & "VALUES ( " & commandValue & " )"

                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = commandUpdate

                        End With
                        ' The INSERT is sent on oConnSQL with no transaction around it. A
                        ' successful insert is therefore permanent at once and stays even if a
                        ' later pass for the same receipt fails.
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        ' gRowsAdded rises only after ExecuteNonQuery returns without an
                        ' exception.
                        gRowsAdded += 1

                    End If

                Catch ex As Exception
                    ' The log line carries the receipt's TxnID and the SQL text being built, but
                    ' not the parameter values, which live only in the command's Parameters.
                    ' NewError records the failure against TableNameQB. The loop then moves on to
                    ' the next receipt, so one bad receipt never stops the batch.
                    failedReceipts.Add(item)
                    ' IsNot Nothing guards the case where no command has been created yet in this
                    ' run. commandSQL may otherwise refer to a command already disposed on an
                    ' earlier success path, and calling Dispose on a SqlCommand a second time has
                    ' no further effect.
                    If commandSQL IsNot Nothing Then commandSQL.Dispose()
                    ' Concatenating item.TxnID works even when it is Nothing, because VB's &
                    ' operator treats Nothing as an empty string, so the log line itself cannot
                    ' throw on a missing TxnID.
                    glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & item.TxnID & ". " & commandUpdate & " " & ex.Message, gMyName, False)
                    ' NewError receives TableNameQB and the exception message, not the TxnID. The
                    ' per-receipt detail is therefore only in the log line above.
                    NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                End Try

            Next

            ' The child tables are written only after every receipt header has been processed.
            ' Each child type gets its own full pass over the list, in this order: linked
            ' transactions, expense lines, item lines, then group lines. None of them run when
            ' gSupportSubTablesPopulate is off.
            If gSupportSubTablesPopulate Then

                ' Receipts that failed in the header pass are not skipped here. Their linked
                ' transactions are still cleared and rewritten, even when the header row itself
                ' was not written.
                For Each parentRecord As ItemReceipt In _itemReceipList
                    ' A receipt with no linked transactions gets only the DeleteChildRecordFromDB
                    ' call in the Else below. Rows already stored for that receipt in linkedtxnret
                    ' are removed and nothing is inserted. The other three passes follow the same
                    ' rule for their own lists.
                    If parentRecord.linkedTxnList.Count > 0 Then

                        ' There is one Try per receipt. A failure rolls back and logs this
                        ' receipt's linked transactions, then the loop moves on to the next
                        ' receipt.
                        Try

                            ' The check sits before BEGIN TRANSACTION, so leaving the method here
                            ' never leaves a transaction that this pass opened.
                            If gCancel = True Then
                                RaiseEvent CancelEvent()
                                Exit Sub
                            End If

                            ' Existing child rows are cleared before any new line is inserted, and
                            ' the clearing and the inserts share one Try and one transaction. If an
                            ' insert fails partway through, the catch stops this receipt's
                            ' remaining lines and rolls back the clearing and the lines inserted
                            ' before the failure, so the stored rows stay until a later run.
                            ExecSQLServerTxnText("BEGIN TRANSACTION")
                            ' When two receipts in the list share a TxnID, the second one's
                            ' clearing removes the linked transactions just inserted for the
                            ' first. Only the later receipt's lines then remain.
                            DeleteChildRecordFromDB("linkedtxnret", parentRecord.TxnID)

                            ' This status text is raised once per receipt that has linked
                            ' transactions, after its clearing and before its first line is sent.
                            RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                            ' lineCount and totalLine are declared inside the Try, so they are
                            ' fresh for each receipt.
                            Dim lineCount As Long = 0
                            Dim totalLine As Long = parentRecord.linkedTxnList.Count
                            For Each childItem As LinkedTxn In parentRecord.linkedTxnList

                                lineCount += 1
                                ' Progress restarts for each receipt. For example, a receipt with
                                ' three linked transactions raises RecordEvent(1,3), (2,3) and
                                ' then (3,3), and the next receipt starts again at 1. The counters
                                ' are Long, while the header pass reports gRecordSent against
                                ' gtotalRecord.
                                RaiseEvent RecordEvent(lineCount, totalLine)

                                commandInsert = ""
                                commandValue = ""
                                ' If a conversion throws while the lists are still being built,
                                ' the catch logs only this prefix. commandInsert and commandValue
                                ' are joined onto it only at the end of the line.
                                commandUpdate = "INSERT INTO linkedtxnret ( "

                                commandSQL = New SqlCommand()
                                With commandSQL

                                    .Parameters.Clear()

                                    ' The linked transaction's own TxnID goes first and carries no
                                    ' leading comma; every later column adds its own. This is the
                                    ' linked transaction's TxnID, while PARENT_IDKEY is a separate
                                    ' column further down.
                                    If childItem.TxnID <> "" Then
                                        .Parameters.AddWithValue("@TxnID", childItem.TxnID)
                                        commandInsert &= "TxnID"
                                        commandValue &= "@TxnID"
                                    End If

                                    ' TxnType and LinkType are stored as received. Nothing here
                                    ' checks them against a fixed set of values.
                                    If childItem.TxnType <> "" Then
                                        .Parameters.AddWithValue("@TxnType", childItem.TxnType)
                                        commandInsert &= ",TxnType"
                                        commandValue &= ",@TxnType"
                                    End If

                                    If childItem.TxnDate <> "" Then
                                        ' The linked transaction's date is parsed with the current
                                        ' culture, like the receipt's own dates. A failure here
                                        ' ends this receipt's linked-transaction lines and rolls
                                        ' them back.
                                        .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(childItem.TxnDate))
                                        commandInsert &= ",TxnDate"
                                        commandValue &= ",@TxnDate"
                                    End If

                                    If childItem.RefNumber <> "" Then
                                        .Parameters.AddWithValue("@RefNumber", childItem.RefNumber)
                                        commandInsert &= ",RefNumber"
                                        commandValue &= ",@RefNumber"
                                    End If

                                    If childItem.LinkType <> "" Then
                                        .Parameters.AddWithValue("@LinkType", childItem.LinkType)
                                        commandInsert &= ",LinkType"
                                        commandValue &= ",@LinkType"
                                    End If

                                    If childItem.Amount <> "" Then
                                        ' Convert.ToDecimal with the invariant culture accepts a
                                        ' leading sign, so "-25.00" is stored as -25.00 and "25"
                                        ' as 25.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childItem.Amount, CultureInfo.InvariantCulture))
                                        commandInsert &= ",Amount"
                                        commandValue &= ",@Amount"
                                    End If
                                    ' PARENT_IDKEY is taken from the child line as it stands, not
                                    ' from parentRecord.TxnID. The delete above uses
                                    ' parentRecord.TxnID, so the two are not forced to agree here.
                                    If childItem.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", childItem.PARENT_IDKEY)
                                        commandInsert &= ",PARENT_IDKEY"
                                        commandValue &= ",@PARENT_IDKEY"
                                    End If

                                    ' A SeqNum of -1 means no sequence number, and the column is
                                    ' then left out of the insert. Any other value, including 0,
                                    ' is written. It is sent as a string, so SQL Server converts
                                    ' it to the column's type and rejects it if that conversion
                                    ' fails.
                                    If childItem.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", childItem.SeqNum.ToString)
                                        commandInsert &= ",SeqNum"
                                        commandValue &= ",@SeqNum"
                                    End If

                                    ' Worked example: a linked transaction with TxnID, TxnType and
                                    ' Amount set, and SeqNum 2, gives "INSERT INTO linkedtxnret (
                                    ' TxnID,TxnType,Amount,SeqNum ) VALUES (
                                    ' @TxnID,@TxnType,@Amount,@SeqNum )".
                                    commandUpdate &= commandInsert & " ) " & "VALUES ( " & commandValue & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = commandUpdate

                                End With
                                ' Lines are inserted one at a time inside the open transaction.
                                ' They become permanent only at the COMMIT after the loop.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                            Next
                            ' COMMIT is reached only when every line of this receipt was inserted.
                            ' A receipt with three lines either commits all three together with
                            ' its clearing, or none of them.
                            ExecSQLServerTxnText("COMMIT TRANSACTION")

                        Catch ex As Exception
                            ' RollbackSQLServerTxn is called first, before the log entry and
                            ' NewError. The error is then recorded after this receipt's pass has
                            ' been rolled back.
                            RollbackSQLServerTxn()
                            ' commandUpdate holds whichever statement text was last assigned. It
                            ' shows the failing insert only when the error came after this
                            ' receipt's first line was started. If DeleteChildRecordFromDB throws,
                            ' the log shows the previous receipt's last statement.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & parentRecord.TxnID & ". " & commandUpdate & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                        End Try

                    Else
                        ' This clearing runs outside the Try and outside any transaction, and no
                        ' cancel check precedes it. Receipts without linked transactions are
                        ' therefore still cleared after a cancel is requested, until the next
                        ' receipt with lines reaches the check above.
                        DeleteChildRecordFromDB("linkedtxnret", parentRecord.TxnID)
                    End If
                Next
                ' The expense pass starts only after every receipt's linked transactions are done.
                ' A failure caught in the linked-transaction pass does not stop expense lines from
                ' being written.
                For Each parentRecord As ItemReceipt In _itemReceipList
                    If parentRecord.expenseLineRetList.Count > 0 Then

                        Try

                            ' The cancel check runs once per receipt, before its expense lines are
                            ' cleared.
                            If gCancel = True Then
                                RaiseEvent CancelEvent()
                                Exit Sub
                            End If

                            ' The same rule as the linked-transaction pass applies here: an empty
                            ' expense list gets only the clearing, in the Else below, and here the
                            ' clearing shares one Try and one transaction with the inserts.
                            ExecSQLServerTxnText("BEGIN TRANSACTION")
                            DeleteChildRecordFromDB("expenselineret", parentRecord.TxnID)

                            RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                            Dim lineCount As Long = 0
                            Dim totalLine As Long = parentRecord.expenseLineRetList.Count
                            For Each childItem As ExpenseLineRet In parentRecord.expenseLineRetList

                                lineCount += 1
                                RaiseEvent RecordEvent(lineCount, totalLine)

                                commandInsert = ""
                                commandValue = ""
                                commandUpdate = "INSERT INTO expenselineret ( "

                                commandSQL = New SqlCommand()
                                With commandSQL

                                    .Parameters.Clear()

                                    ' TxnLineID is the only expense column without a leading
                                    ' comma, and it must stay first.
                                    If childItem.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", childItem.TxnLineID)
                                        commandInsert &= "TxnLineID"
                                        commandValue &= "@TxnLineID"
                                    End If

                                    ' AccountRef and the other reference pairs are each written
                                    ' only when non-empty. An empty ListID with a filled FullName
                                    ' stores just the name.
                                    If childItem.AccountRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@AccountRef_ListID", childItem.AccountRef_ListID)
                                        commandInsert &= ",AccountRef_ListID"
                                        commandValue &= ",@AccountRef_ListID"
                                    End If

                                    If childItem.AccountRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@AccountRef_FullName", childItem.AccountRef_FullName)
                                        commandInsert &= ",AccountRef_FullName"
                                        commandValue &= ",@AccountRef_FullName"
                                    End If

                                    ' The amount is parsed as Decimal with the invariant culture.
                                    ' Text that cannot be parsed ends this receipt's expense lines
                                    ' at this line.
                                    If childItem.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childItem.Amount, CultureInfo.InvariantCulture))
                                        commandInsert &= ",Amount"
                                        commandValue &= ",@Amount"
                                    End If

                                    ' Expense lines use the same @FooMemo placeholder and [Memo]
                                    ' column as the receipt header.
                                    If childItem.Memo <> "" Then
                                        .Parameters.AddWithValue("@FooMemo", childItem.Memo)
                                        commandInsert &= ",[Memo]"
                                        commandValue &= ",@FooMemo"
                                    End If

                                    If childItem.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", childItem.CustomerRef_ListID)
                                        commandInsert &= ",CustomerRef_ListID"
                                        commandValue &= ",@CustomerRef_ListID"
                                    End If

                                    If childItem.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", childItem.CustomerRef_FullName)
                                        commandInsert &= ",CustomerRef_FullName"
                                        commandValue &= ",@CustomerRef_FullName"
                                    End If

                                    If childItem.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", childItem.ClassRef_ListID)
                                        commandInsert &= ",ClassRef_ListID"
                                        commandValue &= ",@ClassRef_ListID"
                                    End If

                                    If childItem.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", childItem.ClassRef_FullName)
                                        commandInsert &= ",ClassRef_FullName"
                                        commandValue &= ",@ClassRef_FullName"
                                    End If

                                    If childItem.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", childItem.SalesTaxCodeRef_ListID)
                                        commandInsert &= ",SalesTaxCodeRef_ListID"
                                        commandValue &= ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If childItem.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", childItem.SalesTaxCodeRef_FullName)
                                        commandInsert &= ",SalesTaxCodeRef_FullName"
                                        commandValue &= ",@SalesTaxCodeRef_FullName"
                                    End If

                                    ' BillableStatus is stored as text exactly as received, with
                                    ' no conversion.
                                    If childItem.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", childItem.BillableStatus)
                                        commandInsert &= ",BillableStatus"
                                        commandValue &= ",@BillableStatus"
                                    End If

                                    If childItem.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", childItem.SalesRepRef_ListID)
                                        commandInsert &= ",SalesRepRef_ListID"
                                        commandValue &= ",@SalesRepRef_ListID"
                                    End If

                                    If childItem.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", childItem.SalesRepRef_FullName)
                                        commandInsert &= ",SalesRepRef_FullName"
                                        commandValue &= ",@SalesRepRef_FullName"
                                    End If
                                    ' The fifteen custom fields are each written only when
                                    ' non-empty. An empty field is left out of the column list, so
                                    ' the row gets that column's default.
                                    If childItem.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", childItem.CustomField1)
                                        commandInsert &= ",CustomField1"
                                        commandValue &= ",@CustomField1"
                                    End If

                                    If childItem.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", childItem.CustomField2)
                                        commandInsert &= ",CustomField2"
                                        commandValue &= ",@CustomField2"
                                    End If

                                    If childItem.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", childItem.CustomField3)
                                        commandInsert &= ",CustomField3"
                                        commandValue &= ",@CustomField3"
                                    End If

                                    If childItem.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", childItem.CustomField4)
                                        commandInsert &= ",CustomField4"
                                        commandValue &= ",@CustomField4"
                                    End If

                                    If childItem.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", childItem.CustomField5)
                                        commandInsert &= ",CustomField5"
                                        commandValue &= ",@CustomField5"
                                    End If

                                    If childItem.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", childItem.CustomField6)
                                        commandInsert &= ",CustomField6"
                                        commandValue &= ",@CustomField6"
                                    End If

                                    If childItem.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", childItem.CustomField7)
                                        commandInsert &= ",CustomField7"
                                        commandValue &= ",@CustomField7"
                                    End If

                                    If childItem.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", childItem.CustomField8)
                                        commandInsert &= ",CustomField8"
                                        commandValue &= ",@CustomField8"
                                    End If

                                    If childItem.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", childItem.CustomField9)
                                        commandInsert &= ",CustomField9"
                                        commandValue &= ",@CustomField9"
                                    End If

                                    If childItem.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", childItem.CustomField10)
                                        commandInsert &= ",CustomField10"
                                        commandValue &= ",@CustomField10"
                                    End If

                                    If childItem.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", childItem.CustomField11)
                                        commandInsert &= ",CustomField11"
                                        commandValue &= ",@CustomField11"
                                    End If

                                    If childItem.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", childItem.CustomField12)
                                        commandInsert &= ",CustomField12"
                                        commandValue &= ",@CustomField12"
                                    End If

                                    If childItem.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", childItem.CustomField13)
                                        commandInsert &= ",CustomField13"
                                        commandValue &= ",@CustomField13"
                                    End If

                                    If childItem.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", childItem.CustomField14)
                                        commandInsert &= ",CustomField14"
                                        commandValue &= ",@CustomField14"
                                    End If

                                    If childItem.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", childItem.CustomField15)
                                        commandInsert &= ",CustomField15"
                                        commandValue &= ",@CustomField15"
                                    End If
                                    ' PARENT_IDKEY comes from the expense line itself. The
                                    ' clearing above is keyed by parentRecord.TxnID instead.
                                    If childItem.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", childItem.PARENT_IDKEY)
                                        commandInsert &= ",PARENT_IDKEY"
                                        commandValue &= ",@PARENT_IDKEY"
                                    End If

                                    ' -1 marks a missing sequence number here as well; 0 and
                                    ' positive values are written as strings.
                                    If childItem.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", childItem.SeqNum.ToString)
                                        commandInsert &= ",SeqNum"
                                        commandValue &= ",@SeqNum"
                                    End If

                                    ' Consider an expense line with TxnLineID, AccountRef_ListID
                                    ' and Amount set and a SeqNum of -1. It gives "INSERT INTO
                                    ' expenselineret ( TxnLineID,AccountRef_ListID,Amount ) VALUES
                                    ' ( @TxnLineID,@AccountRef_ListID,@Amount )".
                                    commandUpdate &= commandInsert & " ) " & "VALUES ( " & commandValue & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = commandUpdate

                                End With
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                            Next
                            ' The commit covers this receipt's expense clearing and all of its
                            ' expense lines, and nothing from other receipts.
                            ExecSQLServerTxnText("COMMIT TRANSACTION")

                        Catch ex As Exception
                            RollbackSQLServerTxn()
                            ' The log names parentRecord.TxnID, the receipt's identifier. The
                            ' failing expense line is identified only through the SQL text, which
                            ' carries column names but no values.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & parentRecord.TxnID & ". " & commandUpdate & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                        End Try

                    Else
                        ' As in the linked-transaction pass, this clearing has no cancel check and
                        ' no Try around it.
                        DeleteChildRecordFromDB("expenselineret", parentRecord.TxnID)
                    End If
                Next
                For Each parentRecord As ItemReceipt In _itemReceipList
                    If parentRecord.itemLineRetList.Count > 0 Then

                        Try

                            ' Cancelling here leaves the group pass and the index pass unrun for
                            ' all receipts. Item lines already written for earlier receipts stay.
                            If gCancel = True Then
                                RaiseEvent CancelEvent()
                                Exit Sub
                            End If

                            ' Item lines are cleared by the receipt's TxnID. This runs before the
                            ' group pass, which later writes nested lines into this same table.
                            ExecSQLServerTxnText("BEGIN TRANSACTION")
                            DeleteChildRecordFromDB("itemlineret", parentRecord.TxnID)

                            RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                            Dim lineCount As Long = 0
                            Dim totalLine As Long = parentRecord.itemLineRetList.Count
                            ' childItem is an ItemLineRet here, the same type as the nested lines
                            ' of the group pass. That is why both build the same column list for
                            ' itemlineret.
                            For Each childItem As ItemLineRet In parentRecord.itemLineRetList

                                lineCount += 1
                                RaiseEvent RecordEvent(lineCount, totalLine)

                                commandInsert = ""
                                commandValue = ""
                                commandUpdate = "INSERT INTO itemlineret ( "

                                commandSQL = New SqlCommand()
                                With commandSQL

                                    .Parameters.Clear()

                                    ' TxnLineID is the only item-line column without a leading
                                    ' comma, and it must stay first.
                                    If childItem.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", childItem.TxnLineID)
                                        commandInsert &= "TxnLineID"
                                        commandValue &= "@TxnLineID"
                                    End If

                                    If childItem.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", childItem.ItemRef_ListID)
                                        commandInsert &= ",ItemRef_ListID"
                                        commandValue &= ",@ItemRef_ListID"
                                    End If

                                    If childItem.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", childItem.ItemRef_FullName)
                                        commandInsert &= ",ItemRef_FullName"
                                        commandValue &= ",@ItemRef_FullName"
                                    End If

                                    If childItem.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", childItem.SalesRepRef_ListID)
                                        commandInsert &= ",SalesRepRef_ListID"
                                        commandValue &= ",@SalesRepRef_ListID"
                                    End If

                                    If childItem.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", childItem.SalesRepRef_FullName)
                                        commandInsert &= ",SalesRepRef_FullName"
                                        commandValue &= ",@SalesRepRef_FullName"
                                    End If

                                    ' Inventory site and site location references are written only
                                    ' when present. Lines without sites leave those columns at
                                    ' their table defaults.
                                    If childItem.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", childItem.InvSiteRef_ListID)
                                        commandInsert &= ",InvSiteRef_ListID"
                                        commandValue &= ",@InvSiteRef_ListID"
                                    End If

                                    If childItem.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", childItem.InvSiteRef_FullName)
                                        commandInsert &= ",InvSiteRef_FullName"
                                        commandValue &= ",@InvSiteRef_FullName"
                                    End If

                                    If childItem.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", childItem.InvSiteLocRef_ListID)
                                        commandInsert &= ",InvSiteLocRef_ListID"
                                        commandValue &= ",@InvSiteLocRef_ListID"
                                    End If

                                    If childItem.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", childItem.InvSiteLocRef_FullName)
                                        commandInsert &= ",InvSiteLocRef_FullName"
                                        commandValue &= ",@InvSiteLocRef_FullName"
                                    End If

                                    ' SerialNumber and LotNumber are independent. A line may carry
                                    ' either one, both or neither, and each is stored as text.
                                    If childItem.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", childItem.SerialNumber)
                                        commandInsert &= ",SerialNumber"
                                        commandValue &= ",@SerialNumber"
                                    End If

                                    If childItem.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", childItem.LotNumber)
                                        commandInsert &= ",LotNumber"
                                        commandValue &= ",@LotNumber"
                                    End If

                                    If childItem.Desc <> "" Then
                                        ' Desc is a T-SQL keyword, so the column name must stay in
                                        ' square brackets. The parameter uses @FooDesc so that it
                                        ' does not carry the bare keyword as its name.
                                        .Parameters.AddWithValue("@FooDesc", childItem.Desc)
                                        commandInsert &= ",[Desc]"
                                        commandValue &= ",@FooDesc"
                                    End If

                                    ' Quantity, Cost and Amount are each parsed as Decimal with
                                    ' the invariant culture. The first value that fails to parse
                                    ' ends this receipt's item lines.
                                    If childItem.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(childItem.Quantity, CultureInfo.InvariantCulture))
                                        commandInsert &= ",Quantity"
                                        commandValue &= ",@Quantity"
                                    End If

                                    ' UnitOfMeasure sits between Quantity and Cost in both lists.
                                    ' Order does not matter, because each name and its placeholder
                                    ' are appended together.
                                    If childItem.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", childItem.UnitOfMeasure)
                                        commandInsert &= ",UnitOfMeasure"
                                        commandValue &= ",@UnitOfMeasure"
                                    End If

                                    ' Cost and Amount are each taken as given. Amount is not
                                    ' recalculated from Quantity times Cost, so Quantity "2", Cost
                                    ' "5.00" and Amount "9.00" are stored as 2, 5.00 and 9.00.
                                    If childItem.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(childItem.Cost, CultureInfo.InvariantCulture))
                                        commandInsert &= ",Cost"
                                        commandValue &= ",@Cost"
                                    End If

                                    If childItem.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childItem.Amount, CultureInfo.InvariantCulture))
                                        commandInsert &= ",Amount"
                                        commandValue &= ",@Amount"
                                    End If

                                    If childItem.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", childItem.CustomerRef_ListID)
                                        commandInsert &= ",CustomerRef_ListID"
                                        commandValue &= ",@CustomerRef_ListID"
                                    End If

                                    If childItem.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", childItem.CustomerRef_FullName)
                                        commandInsert &= ",CustomerRef_FullName"
                                        commandValue &= ",@CustomerRef_FullName"
                                    End If

                                    If childItem.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", childItem.ClassRef_ListID)
                                        commandInsert &= ",ClassRef_ListID"
                                        commandValue &= ",@ClassRef_ListID"
                                    End If

                                    If childItem.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", childItem.ClassRef_FullName)
                                        commandInsert &= ",ClassRef_FullName"
                                        commandValue &= ",@ClassRef_FullName"
                                    End If

                                    If childItem.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", childItem.SalesTaxCodeRef_ListID)
                                        commandInsert &= ",SalesTaxCodeRef_ListID"
                                        commandValue &= ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If childItem.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", childItem.SalesTaxCodeRef_FullName)
                                        commandInsert &= ",SalesTaxCodeRef_FullName"
                                        commandValue &= ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If childItem.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", childItem.BillableStatus)
                                        commandInsert &= ",BillableStatus"
                                        commandValue &= ",@BillableStatus"
                                    End If

                                    ' LinkedTxnID and LinkedTxnLineID are written as plain
                                    ' strings, with no check that the rows they name exist.
                                    If childItem.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", childItem.LinkedTxnID)
                                        commandInsert &= ",LinkedTxnID"
                                        commandValue &= ",@LinkedTxnID"
                                    End If

                                    If childItem.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", childItem.LinkedTxnLineID)
                                        commandInsert &= ",LinkedTxnLineID"
                                        commandValue &= ",@LinkedTxnLineID"
                                    End If
                                    If childItem.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", childItem.CustomField1)
                                        commandInsert &= ",CustomField1"
                                        commandValue &= ",@CustomField1"
                                    End If

                                    If childItem.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", childItem.CustomField2)
                                        commandInsert &= ",CustomField2"
                                        commandValue &= ",@CustomField2"
                                    End If

                                    If childItem.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", childItem.CustomField3)
                                        commandInsert &= ",CustomField3"
                                        commandValue &= ",@CustomField3"
                                    End If

                                    If childItem.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", childItem.CustomField4)
                                        commandInsert &= ",CustomField4"
                                        commandValue &= ",@CustomField4"
                                    End If

                                    If childItem.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", childItem.CustomField5)
                                        commandInsert &= ",CustomField5"
                                        commandValue &= ",@CustomField5"
                                    End If

                                    If childItem.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", childItem.CustomField6)
                                        commandInsert &= ",CustomField6"
                                        commandValue &= ",@CustomField6"
                                    End If

                                    If childItem.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", childItem.CustomField7)
                                        commandInsert &= ",CustomField7"
                                        commandValue &= ",@CustomField7"
                                    End If

                                    If childItem.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", childItem.CustomField8)
                                        commandInsert &= ",CustomField8"
                                        commandValue &= ",@CustomField8"
                                    End If

                                    If childItem.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", childItem.CustomField9)
                                        commandInsert &= ",CustomField9"
                                        commandValue &= ",@CustomField9"
                                    End If

                                    If childItem.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", childItem.CustomField10)
                                        commandInsert &= ",CustomField10"
                                        commandValue &= ",@CustomField10"
                                    End If

                                    If childItem.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", childItem.CustomField11)
                                        commandInsert &= ",CustomField11"
                                        commandValue &= ",@CustomField11"
                                    End If

                                    If childItem.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", childItem.CustomField12)
                                        commandInsert &= ",CustomField12"
                                        commandValue &= ",@CustomField12"
                                    End If

                                    If childItem.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", childItem.CustomField13)
                                        commandInsert &= ",CustomField13"
                                        commandValue &= ",@CustomField13"
                                    End If

                                    If childItem.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", childItem.CustomField14)
                                        commandInsert &= ",CustomField14"
                                        commandValue &= ",@CustomField14"
                                    End If

                                    If childItem.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", childItem.CustomField15)
                                        commandInsert &= ",CustomField15"
                                        commandValue &= ",@CustomField15"
                                    End If
                                    ' PARENT_IDKEY comes from the line, not from parentRecord, as
                                    ' in the other child passes.
                                    If childItem.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", childItem.PARENT_IDKEY)
                                        commandInsert &= ",PARENT_IDKEY"
                                        commandValue &= ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written only when non-empty. Plain item
                                    ' lines taken from itemLineRetList can still carry it if the
                                    ' source set it.
                                    If childItem.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", childItem.GroupPARENT_IDKEY)
                                        commandInsert &= ",GroupPARENT_IDKEY"
                                        commandValue &= ",@GroupPARENT_IDKEY"
                                    End If
                                    ' -1 marks a missing sequence number; 0 and positive values
                                    ' are written as strings.
                                    If childItem.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", childItem.SeqNum.ToString)
                                        commandInsert &= ",SeqNum"
                                        commandValue &= ",@SeqNum"
                                    End If

                                    ' Consider an item line with TxnLineID, ItemRef_ListID and
                                    ' Quantity "3" set and SeqNum 0. It gives "INSERT INTO
                                    ' itemlineret ( TxnLineID,ItemRef_ListID,Quantity,SeqNum )
                                    ' VALUES ( @TxnLineID,@ItemRef_ListID,@Quantity,@SeqNum )".
                                    ' SeqNum 0 is included because only -1 is left out.
                                    commandUpdate &= commandInsert & " ) " & "VALUES ( " & commandValue & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = commandUpdate

                                End With
                                ' Each line is its own statement. There is no batching, so a
                                ' receipt with n lines costs n round trips after its delete.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                            Next
                            ExecSQLServerTxnText("COMMIT TRANSACTION")

                        Catch ex As Exception
                            RollbackSQLServerTxn()
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & parentRecord.TxnID & ". " & commandUpdate & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                        End Try

                    Else
                        ' This call runs for a receipt with no plain item lines even when that
                        ' receipt has group lines.
                        DeleteChildRecordFromDB("itemlineret", parentRecord.TxnID)
                    End If
                Next
                ' Group lines are handled last among the child passes, because each group line's
                ' nested item lines are written to itemlineret after the item-line pass has
                ' finished.
                For Each parentRecord As ItemReceipt In _itemReceipList
                    If parentRecord.itemGroupLineRetList.Count > 0 Then

                        Try

                            ' The cancel check runs once per receipt, before its group lines are
                            ' cleared. Nothing is checked between group lines, so one receipt's
                            ' groups finish before a cancel takes effect.
                            If gCancel = True Then
                                RaiseEvent CancelEvent()
                                Exit Sub
                            End If

                            ' Group lines are cleared by the receipt's TxnID. The nested item
                            ' lines are cleared separately, one group line at a time, further
                            ' down.
                            ExecSQLServerTxnText("BEGIN TRANSACTION")
                            DeleteChildRecordFromDB("itemgrouplineret", parentRecord.TxnID)

                            RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                            Dim lineCount As Long = 0
                            Dim totalLine As Long = parentRecord.itemGroupLineRetList.Count
                            ' The group progress counter counts group lines only. totalLine is the
                            ' number of group lines, not including their nested item lines.
                            For Each childItem As ItemGroupLineRet In parentRecord.itemGroupLineRetList

                                lineCount += 1
                                RaiseEvent RecordEvent(lineCount, totalLine)

                                commandInsert = ""
                                commandValue = ""
                                commandUpdate = "INSERT INTO itemgrouplineret ( "

                                commandSQL = New SqlCommand()
                                With commandSQL

                                    .Parameters.Clear()

                                    ' TxnLineID is the only group-line column without a leading
                                    ' comma, and it must stay first. Its value also keys the
                                    ' clearing of this group's nested lines below.
                                    If childItem.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", childItem.TxnLineID)
                                        commandInsert &= "TxnLineID"
                                        commandValue &= "@TxnLineID"
                                    End If

                                    ' A group line carries both an ItemRef pair and an
                                    ' ItemGroupRef pair. Each of the four values is optional and
                                    ' written independently.
                                    If childItem.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", childItem.ItemRef_ListID)
                                        commandInsert &= ",ItemRef_ListID"
                                        commandValue &= ",@ItemRef_ListID"
                                    End If

                                    If childItem.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", childItem.ItemRef_FullName)
                                        commandInsert &= ",ItemRef_FullName"
                                        commandValue &= ",@ItemRef_FullName"
                                    End If

                                    If childItem.ItemGroupRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemGroupRef_ListID", childItem.ItemGroupRef_ListID)
                                        commandInsert &= ",ItemGroupRef_ListID"
                                        commandValue &= ",@ItemGroupRef_ListID"
                                    End If

                                    If childItem.ItemGroupRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemGroupRef_FullName", childItem.ItemGroupRef_FullName)
                                        commandInsert &= ",ItemGroupRef_FullName"
                                        commandValue &= ",@ItemGroupRef_FullName"
                                    End If

                                    ' The group line's description uses the same @FooDesc and
                                    ' [Desc] pairing as item lines.
                                    If childItem.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", childItem.Desc)
                                        commandInsert &= ",[Desc]"
                                        commandValue &= ",@FooDesc"
                                    End If

                                    ' The group's Quantity is converted with the invariant
                                    ' culture, like the line quantities, so "1.5" is read as 1.5
                                    ' on any machine.
                                    If childItem.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(childItem.Quantity, CultureInfo.InvariantCulture))
                                        commandInsert &= ",Quantity"
                                        commandValue &= ",@Quantity"
                                    End If

                                    If childItem.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", childItem.UnitOfMeasure)
                                        commandInsert &= ",UnitOfMeasure"
                                        commandValue &= ",@UnitOfMeasure"
                                    End If

                                    ' The group's TotalAmount is parsed as Decimal with the
                                    ' invariant culture. A failure here skips this group line, its
                                    ' nested lines, and every group line after it for this
                                    ' receipt.
                                    If childItem.TotalAmount <> "" Then
                                        .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(childItem.TotalAmount, CultureInfo.InvariantCulture))
                                        commandInsert &= ",TotalAmount"
                                        commandValue &= ",@TotalAmount"
                                    End If
                                    ' Group lines carry the same fifteen optional custom fields as
                                    ' item and expense lines, each left at its table default when
                                    ' empty.
                                    If childItem.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", childItem.CustomField1)
                                        commandInsert &= ",CustomField1"
                                        commandValue &= ",@CustomField1"
                                    End If

                                    If childItem.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", childItem.CustomField2)
                                        commandInsert &= ",CustomField2"
                                        commandValue &= ",@CustomField2"
                                    End If

                                    If childItem.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", childItem.CustomField3)
                                        commandInsert &= ",CustomField3"
                                        commandValue &= ",@CustomField3"
                                    End If

                                    If childItem.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", childItem.CustomField4)
                                        commandInsert &= ",CustomField4"
                                        commandValue &= ",@CustomField4"
                                    End If

                                    If childItem.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", childItem.CustomField5)
                                        commandInsert &= ",CustomField5"
                                        commandValue &= ",@CustomField5"
                                    End If

                                    If childItem.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", childItem.CustomField6)
                                        commandInsert &= ",CustomField6"
                                        commandValue &= ",@CustomField6"
                                    End If

                                    If childItem.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", childItem.CustomField7)
                                        commandInsert &= ",CustomField7"
                                        commandValue &= ",@CustomField7"
                                    End If

                                    If childItem.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", childItem.CustomField8)
                                        commandInsert &= ",CustomField8"
                                        commandValue &= ",@CustomField8"
                                    End If

                                    If childItem.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", childItem.CustomField9)
                                        commandInsert &= ",CustomField9"
                                        commandValue &= ",@CustomField9"
                                    End If

                                    If childItem.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", childItem.CustomField10)
                                        commandInsert &= ",CustomField10"
                                        commandValue &= ",@CustomField10"
                                    End If

                                    If childItem.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", childItem.CustomField11)
                                        commandInsert &= ",CustomField11"
                                        commandValue &= ",@CustomField11"
                                    End If

                                    If childItem.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", childItem.CustomField12)
                                        commandInsert &= ",CustomField12"
                                        commandValue &= ",@CustomField12"
                                    End If

                                    If childItem.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", childItem.CustomField13)
                                        commandInsert &= ",CustomField13"
                                        commandValue &= ",@CustomField13"
                                    End If

                                    If childItem.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", childItem.CustomField14)
                                        commandInsert &= ",CustomField14"
                                        commandValue &= ",@CustomField14"
                                    End If

                                    If childItem.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", childItem.CustomField15)
                                        commandInsert &= ",CustomField15"
                                        commandValue &= ",@CustomField15"
                                    End If
                                    ' PARENT_IDKEY is the group line's own value, as in the other
                                    ' passes.
                                    If childItem.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", childItem.PARENT_IDKEY)
                                        commandInsert &= ",PARENT_IDKEY"
                                        commandValue &= ",@PARENT_IDKEY"
                                    End If

                                    If childItem.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", childItem.SeqNum.ToString)
                                        commandInsert &= ",SeqNum"
                                        commandValue &= ",@SeqNum"
                                    End If

                                    ' Consider a group line with TxnLineID, ItemGroupRef_ListID
                                    ' and Quantity "1" set and SeqNum -1. It gives "INSERT INTO
                                    ' itemgrouplineret ( TxnLineID,ItemGroupRef_ListID,Quantity )
                                    ' VALUES ( @TxnLineID,@ItemGroupRef_ListID,@Quantity )".
                                    commandUpdate &= commandInsert & " ) " & "VALUES ( " & commandValue & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = commandUpdate

                                End With
                                ' The group line is inserted before its nested lines; a failure
                                ' among the nested lines rolls it back with the rest.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                                ' The nested item lines of a group are cleared by the group line's
                                ' own TxnLineID, not by the receipt's TxnID. This happens once per
                                ' group line, after that group line has been inserted and before
                                ' its nested lines are written. The nested lines go into the same
                                ' itemlineret table that the item-line pass already filled for
                                ' this receipt. That pass runs earlier and calls
                                ' DeleteChildRecordFromDB with the receipt's TxnID, so the two
                                ' passes key their calls differently on one table.
                                DeleteChildRecordFromDB("itemlineret", childItem.TxnLineID)

                                ' The nested item lines raise no RecordEvent, so progress only
                                ' counts group lines. They sit inside the same Try as their group
                                ' line, so one failing nested line also stops the remaining group
                                ' lines of this receipt. Those lines are logged once under the
                                ' receipt's TxnID.
                                For Each childChildItem As ItemLineRet In childItem.itemLineRetList

                                    ' The shared lists are emptied again for each nested line,
                                    ' right after the group line's statement has been sent, so
                                    ' none of the group line's columns carry over.
                                    commandInsert = ""
                                    commandValue = ""
                                    ' After a failure in a nested line, the catch logs this nested
                                    ' statement's text rather than the group line's.
                                    commandUpdate = "INSERT INTO itemlineret ( "

                                    ' Each nested line gets a fresh command. commandSQL no longer
                                    ' refers to the group line's command, which was disposed just
                                    ' above.
                                    commandSQL = New SqlCommand()
                                    With commandSQL

                                        .Parameters.Clear()

                                        ' Nested lines build their column list the same way as
                                        ' plain item lines. TxnLineID has no leading comma, so it
                                        ' must stay first.
                                        If childChildItem.TxnLineID <> "" Then
                                            .Parameters.AddWithValue("@TxnLineID", childChildItem.TxnLineID)
                                            commandInsert &= "TxnLineID"
                                            commandValue &= "@TxnLineID"
                                        End If

                                        If childChildItem.ItemRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@ItemRef_ListID", childChildItem.ItemRef_ListID)
                                            commandInsert &= ",ItemRef_ListID"
                                            commandValue &= ",@ItemRef_ListID"
                                        End If

                                        If childChildItem.ItemRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@ItemRef_FullName", childChildItem.ItemRef_FullName)
                                            commandInsert &= ",ItemRef_FullName"
                                            commandValue &= ",@ItemRef_FullName"
                                        End If

                                        If childChildItem.SalesRepRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@SalesRepRef_ListID", childChildItem.SalesRepRef_ListID)
                                            commandInsert &= ",SalesRepRef_ListID"
                                            commandValue &= ",@SalesRepRef_ListID"
                                        End If

                                        If childChildItem.SalesRepRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@SalesRepRef_FullName", childChildItem.SalesRepRef_FullName)
                                            commandInsert &= ",SalesRepRef_FullName"
                                            commandValue &= ",@SalesRepRef_FullName"
                                        End If

                                        If childChildItem.InvSiteRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@InvSiteRef_ListID", childChildItem.InvSiteRef_ListID)
                                            commandInsert &= ",InvSiteRef_ListID"
                                            commandValue &= ",@InvSiteRef_ListID"
                                        End If

                                        If childChildItem.InvSiteRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@InvSiteRef_FullName", childChildItem.InvSiteRef_FullName)
                                            commandInsert &= ",InvSiteRef_FullName"
                                            commandValue &= ",@InvSiteRef_FullName"
                                        End If

                                        If childChildItem.InvSiteLocRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", childChildItem.InvSiteLocRef_ListID)
                                            commandInsert &= ",InvSiteLocRef_ListID"
                                            commandValue &= ",@InvSiteLocRef_ListID"
                                        End If

                                        If childChildItem.InvSiteLocRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", childChildItem.InvSiteLocRef_FullName)
                                            commandInsert &= ",InvSiteLocRef_FullName"
                                            commandValue &= ",@InvSiteLocRef_FullName"
                                        End If

                                        If childChildItem.SerialNumber <> "" Then
                                            .Parameters.AddWithValue("@SerialNumber", childChildItem.SerialNumber)
                                            commandInsert &= ",SerialNumber"
                                            commandValue &= ",@SerialNumber"
                                        End If

                                        If childChildItem.LotNumber <> "" Then
                                            .Parameters.AddWithValue("@LotNumber", childChildItem.LotNumber)
                                            commandInsert &= ",LotNumber"
                                            commandValue &= ",@LotNumber"
                                        End If

                                        If childChildItem.Desc <> "" Then
                                            .Parameters.AddWithValue("@FooDesc", childChildItem.Desc)
                                            commandInsert &= ",[Desc]"
                                            commandValue &= ",@FooDesc"
                                        End If

                                        ' Nested quantity, cost and amount use the invariant
                                        ' culture too. A failure here ends the receipt's group
                                        ' pass at this nested line, and that pass is rolled back.
                                        If childChildItem.Quantity <> "" Then
                                            .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(childChildItem.Quantity, CultureInfo.InvariantCulture))
                                            commandInsert &= ",Quantity"
                                            commandValue &= ",@Quantity"
                                        End If

                                        If childChildItem.UnitOfMeasure <> "" Then
                                            .Parameters.AddWithValue("@UnitOfMeasure", childChildItem.UnitOfMeasure)
                                            commandInsert &= ",UnitOfMeasure"
                                            commandValue &= ",@UnitOfMeasure"
                                        End If

                                        If childChildItem.Cost <> "" Then
                                            .Parameters.AddWithValue("@Cost", Convert.ToDecimal(childChildItem.Cost, CultureInfo.InvariantCulture))
                                            commandInsert &= ",Cost"
                                            commandValue &= ",@Cost"
                                        End If

                                        If childChildItem.Amount <> "" Then
                                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childChildItem.Amount, CultureInfo.InvariantCulture))
                                            commandInsert &= ",Amount"
                                            commandValue &= ",@Amount"
                                        End If

                                        If childChildItem.CustomerRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@CustomerRef_ListID", childChildItem.CustomerRef_ListID)
                                            commandInsert &= ",CustomerRef_ListID"
                                            commandValue &= ",@CustomerRef_ListID"
                                        End If

                                        If childChildItem.CustomerRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@CustomerRef_FullName", childChildItem.CustomerRef_FullName)
                                            commandInsert &= ",CustomerRef_FullName"
                                            commandValue &= ",@CustomerRef_FullName"
                                        End If

                                        If childChildItem.ClassRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@ClassRef_ListID", childChildItem.ClassRef_ListID)
                                            commandInsert &= ",ClassRef_ListID"
                                            commandValue &= ",@ClassRef_ListID"
                                        End If

                                        If childChildItem.ClassRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@ClassRef_FullName", childChildItem.ClassRef_FullName)
                                            commandInsert &= ",ClassRef_FullName"
                                            commandValue &= ",@ClassRef_FullName"
                                        End If

                                        If childChildItem.SalesTaxCodeRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", childChildItem.SalesTaxCodeRef_ListID)
                                            commandInsert &= ",SalesTaxCodeRef_ListID"
                                            commandValue &= ",@SalesTaxCodeRef_ListID"
                                        End If

                                        If childChildItem.SalesTaxCodeRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", childChildItem.SalesTaxCodeRef_FullName)
                                            commandInsert &= ",SalesTaxCodeRef_FullName"
                                            commandValue &= ",@SalesTaxCodeRef_FullName"
                                        End If

                                        If childChildItem.BillableStatus <> "" Then
                                            .Parameters.AddWithValue("@BillableStatus", childChildItem.BillableStatus)
                                            commandInsert &= ",BillableStatus"
                                            commandValue &= ",@BillableStatus"
                                        End If

                                        If childChildItem.LinkedTxnID <> "" Then
                                            .Parameters.AddWithValue("@LinkedTxnID", childChildItem.LinkedTxnID)
                                            commandInsert &= ",LinkedTxnID"
                                            commandValue &= ",@LinkedTxnID"
                                        End If

                                        If childChildItem.LinkedTxnLineID <> "" Then
                                            .Parameters.AddWithValue("@LinkedTxnLineID", childChildItem.LinkedTxnLineID)
                                            commandInsert &= ",LinkedTxnLineID"
                                            commandValue &= ",@LinkedTxnLineID"
                                        End If
                                        If childChildItem.CustomField1 <> "" Then
                                            .Parameters.AddWithValue("@CustomField1", childChildItem.CustomField1)
                                            commandInsert &= ",CustomField1"
                                            commandValue &= ",@CustomField1"
                                        End If

                                        If childChildItem.CustomField2 <> "" Then
                                            .Parameters.AddWithValue("@CustomField2", childChildItem.CustomField2)
                                            commandInsert &= ",CustomField2"
                                            commandValue &= ",@CustomField2"
                                        End If

                                        If childChildItem.CustomField3 <> "" Then
                                            .Parameters.AddWithValue("@CustomField3", childChildItem.CustomField3)
                                            commandInsert &= ",CustomField3"
                                            commandValue &= ",@CustomField3"
                                        End If

                                        If childChildItem.CustomField4 <> "" Then
                                            .Parameters.AddWithValue("@CustomField4", childChildItem.CustomField4)
                                            commandInsert &= ",CustomField4"
                                            commandValue &= ",@CustomField4"
                                        End If

                                        If childChildItem.CustomField5 <> "" Then
                                            .Parameters.AddWithValue("@CustomField5", childChildItem.CustomField5)
                                            commandInsert &= ",CustomField5"
                                            commandValue &= ",@CustomField5"
                                        End If

                                        If childChildItem.CustomField6 <> "" Then
                                            .Parameters.AddWithValue("@CustomField6", childChildItem.CustomField6)
                                            commandInsert &= ",CustomField6"
                                            commandValue &= ",@CustomField6"
                                        End If

                                        If childChildItem.CustomField7 <> "" Then
                                            .Parameters.AddWithValue("@CustomField7", childChildItem.CustomField7)
                                            commandInsert &= ",CustomField7"
                                            commandValue &= ",@CustomField7"
                                        End If

                                        If childChildItem.CustomField8 <> "" Then
                                            .Parameters.AddWithValue("@CustomField8", childChildItem.CustomField8)
                                            commandInsert &= ",CustomField8"
                                            commandValue &= ",@CustomField8"
                                        End If

                                        If childChildItem.CustomField9 <> "" Then
                                            .Parameters.AddWithValue("@CustomField9", childChildItem.CustomField9)
                                            commandInsert &= ",CustomField9"
                                            commandValue &= ",@CustomField9"
                                        End If

                                        If childChildItem.CustomField10 <> "" Then
                                            .Parameters.AddWithValue("@CustomField10", childChildItem.CustomField10)
                                            commandInsert &= ",CustomField10"
                                            commandValue &= ",@CustomField10"
                                        End If

                                        If childChildItem.CustomField11 <> "" Then
                                            .Parameters.AddWithValue("@CustomField11", childChildItem.CustomField11)
                                            commandInsert &= ",CustomField11"
                                            commandValue &= ",@CustomField11"
                                        End If

                                        If childChildItem.CustomField12 <> "" Then
                                            .Parameters.AddWithValue("@CustomField12", childChildItem.CustomField12)
                                            commandInsert &= ",CustomField12"
                                            commandValue &= ",@CustomField12"
                                        End If

                                        If childChildItem.CustomField13 <> "" Then
                                            .Parameters.AddWithValue("@CustomField13", childChildItem.CustomField13)
                                            commandInsert &= ",CustomField13"
                                            commandValue &= ",@CustomField13"
                                        End If

                                        If childChildItem.CustomField14 <> "" Then
                                            .Parameters.AddWithValue("@CustomField14", childChildItem.CustomField14)
                                            commandInsert &= ",CustomField14"
                                            commandValue &= ",@CustomField14"
                                        End If

                                        If childChildItem.CustomField15 <> "" Then
                                            .Parameters.AddWithValue("@CustomField15", childChildItem.CustomField15)
                                            commandInsert &= ",CustomField15"
                                            commandValue &= ",@CustomField15"
                                        End If
                                        ' PARENT_IDKEY and GroupPARENT_IDKEY come from the nested
                                        ' line itself, not from the enclosing group line or the
                                        ' receipt.
                                        If childChildItem.PARENT_IDKEY <> "" Then
                                            .Parameters.AddWithValue("@PARENT_IDKEY", childChildItem.PARENT_IDKEY)
                                            commandInsert &= ",PARENT_IDKEY"
                                            commandValue &= ",@PARENT_IDKEY"
                                        End If
                                        ' GroupPARENT_IDKEY is written only when the nested line
                                        ' carries it. Nothing here fills it from the enclosing
                                        ' group line's TxnLineID.
                                        If childChildItem.GroupPARENT_IDKEY <> "" Then
                                            .Parameters.AddWithValue("@GroupPARENT_IDKEY", childChildItem.GroupPARENT_IDKEY)
                                            commandInsert &= ",GroupPARENT_IDKEY"
                                            commandValue &= ",@GroupPARENT_IDKEY"
                                        End If

                                        ' -1 marks a missing sequence number; other values are
                                        ' sent as strings.
                                        If childChildItem.SeqNum <> -1 Then
                                            .Parameters.AddWithValue("@SeqNum", childChildItem.SeqNum.ToString)
                                            commandInsert &= ",SeqNum"
                                            commandValue &= ",@SeqNum"
                                        End If

                                        ' Consider a nested line with TxnLineID, ItemRef_ListID
                                        ' and GroupPARENT_IDKEY set and SeqNum 1. It gives "INSERT
                                        ' INTO itemlineret (
                                        ' TxnLineID,ItemRef_ListID,GroupPARENT_IDKEY,SeqNum )
                                        ' VALUES (
                                        ' @TxnLineID,@ItemRef_ListID,@GroupPARENT_IDKEY,@SeqNum
                                        ' )".
                                        commandUpdate &= commandInsert & " ) " & "VALUES ( " & commandValue & " )"

                                        .Connection = oConnSQL
                                        .CommandType = CommandType.Text
                                        .CommandText = commandUpdate

                                    End With
                                    ' Nested inserts run inside the receipt's group transaction,
                                    ' so they commit or roll back together with every group line
                                    ' of that receipt.
                                    commandSQL.ExecuteNonQuery()
                                    commandSQL.Dispose()

                                Next

                            Next
                            ' One commit covers every group line of the receipt, the clearing of
                            ' each group's nested lines, and the nested lines themselves. With two
                            ' group lines of three nested lines each, eight inserts and three
                            ' clearing calls are committed together.
                            ExecSQLServerTxnText("COMMIT TRANSACTION")

                        Catch ex As Exception
                            RollbackSQLServerTxn()
                            ' This catch covers the group-line insert, the nested-line clearing
                            ' and the nested-line inserts. A failure in any of them stops the rest
                            ' of this receipt's group lines and rolls back this receipt's group
                            ' pass.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & parentRecord.TxnID & ". " & commandUpdate & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                        End Try

                    Else
                        ' A receipt without group lines gets only this group clearing. No
                        ' nested-line clearing call is made for it, since those calls are keyed by
                        ' group TxnLineIDs inside the loop above.
                        DeleteChildRecordFromDB("itemgrouplineret", parentRecord.TxnID)
                    End If
                Next
            End If

            ' The index pass always runs, even when gSupportSubTablesPopulate is off. It skips a
            ' receipt whose header insert or update failed above. A cancel in any earlier pass
            ' exits the method before this point, so no index rows are written for any receipt.
            For Each item As ItemReceipt In _itemReceipList

                ' failedReceipts holds the same objects taken from _itemReceipList, so Contains
                ' finds each failed receipt. The search is linear, so each receipt costs one scan
                ' of failedReceipts.
                If failedReceipts.Contains(item) Then Continue For

                ' A failure in this pass is logged, but the receipt is not added to
                ' failedReceipts, which nothing reads after this loop.
                Try

                    ' Here the status message is raised before the cancel check, unlike in the
                    ' passes above.
                    RaiseEvent StatusEvent("Sending to database: Item")

                    ' A cancel noticed here stops the pass at this receipt. Index rows already
                    ' written in this loop for earlier receipts stay in place.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' DeleteListRecordFromDB is called with the receipt's TxnID before the insert.
                    ' The row written below uses that same value as its ListID.
                    DeleteListRecordFromDB("items", item.TxnID, False)

                    commandInsert = ""
                    commandValue = ""
                    ' If the delete call throws, the catch logs commandUpdate while it still holds
                    ' the previous statement's text, because this prefix is assigned only after
                    ' the delete.
                    commandUpdate = "INSERT INTO items ( "

                    commandSQL = New SqlCommand()
                    With commandSQL

                        .Parameters.Clear()

                        If item.TxnID <> "" Then
                            ' The index row stores the receipt's TxnID in the ListID column, so
                            ' receipts share the items table with records that are keyed by
                            ' ListID.
                            .Parameters.AddWithValue("@ListID", item.TxnID)
                            commandInsert &= "ListID"
                            commandValue &= "@ListID"
                        End If

                        ' TableName is always written, and carries no condition like the other
                        ' columns. It is TableNameDB, while errors are reported under TableNameQB.
                        .Parameters.AddWithValue("@TableName", TableNameDB)
                        commandInsert &= ",TableName"
                        commandValue &= ",@TableName"

                        ' ExternalGUID is added only when non-empty. Otherwise the column falls to
                        ' its table default.
                        If item.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                            commandInsert &= ",ExternalGUID"
                            commandValue &= ",@ExternalGUID"
                        End If

                        ' Worked example: a receipt with a TxnID and no ExternalGUID gives "INSERT
                        ' INTO items ( ListID,TableName ) VALUES ( @ListID,@TableName )".
                        commandUpdate &= commandInsert & " ) " & "VALUES ( " & commandValue & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = commandUpdate

                    End With
                    ' Unlike the header pass, nothing here is counted in gRowsAdded or
                    ' gRowsUpdated.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                Catch ex As Exception
                    ' RollbackSQLServerTxn is not called here, because this pass opens no
                    ' transaction.
                    glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & item.TxnID & ". " & commandUpdate & " " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                End Try

            Next

        Finally

        End Try

    End Sub


#End Region

End Class
