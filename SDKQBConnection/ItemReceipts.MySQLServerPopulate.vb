Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class ItemReceipts

    ''' <summary>
    ''' Writes each receipt header to itemreceipt. When gSupportSubTablesPopulate is True, it then
    ''' rewrites the receipt's linked transactions, expense lines, item lines and item groups. Last,
    ''' it registers every receipt in the items table. Each phase walks the whole list before the
    ''' next one starts, so all headers are written before any child row. A failure is logged for
    ''' that receipt and the loop moves on; only gCancel stops the method early.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _itemReceipList As List(Of ItemReceipt))
        ' Holds only the text of the COUNT(*) existence check. Every statement that writes rows is
        ' built in sSubSQLString instead, so the two never overwrite each other within one
        ' receipt.
        Dim sSQLString As String = ""
        ' Reused for every writing statement in the method: the header UPDATE or INSERT, each
        ' child INSERT and the items INSERT. It is assigned before each statement runs, so every
        ' Catch logs the text of the statement that was being built or run when the failure
        ' happened.
        Dim sSubSQLString As String = ""
        ' Collects column names for an INSERT. It is cleared before each statement, so columns
        ' from the previous receipt or line never carry over into the next one.
        Dim sColList As String = ""
        ' Holds the placeholders for the VALUES clause, in the same order as sColList. MySQL pairs
        ' the two lists by position, so the third placeholder fills the third column named.
        Dim sValueList As String = ""
        ' iRecCount is an Object so the ExecuteScalar result can be kept as returned. MySQL
        ' returns COUNT(*) as a 64-bit integer, which is compared with 0 through late binding
        ' under Option Strict Off. It is declared outside the loop, so a receipt whose existence
        ' check is skipped sees the value left by the previous receipt, or 0 for the first one.
        Dim iRecCount As Object = 0
        ' Receives each receipt whose header step threw, whether it failed in parsing or in MySQL.
        ' Only the items pass at the end reads this list. Example: with receipts A, B and C where
        ' B's TxnNumber is "12a", B is added here and gets no items entry, while A and C get one.
        Dim failedReceipts As New List(Of ItemReceipt)

        ' Each receipt has its own Try, so a parse or database error on one receipt is logged and
        ' the loop continues with the next.
        For Each itemReceip As ItemReceipt In _itemReceipList
            ' Example: with three receipts where the second has a TimeCreated that cannot be
            ' parsed, the first and third are still written, and only the second is logged,
            ' recorded by NewError and added to failedReceipts.
            Try
                ' Cancellation is checked once per receipt, before any SQL for it runs. Exit Sub
                ' also skips the child-table and items passes for every receipt, including those
                ' whose headers were already written.
                If gCancel = True Then
                    ' Handlers of CancelEvent are notified before the method returns. When no
                    ' handler is attached, RaiseEvent does nothing and the method still exits.
                    RaiseEvent CancelEvent()
                    ' Leaves with the run-wide counters as they stand, so gRecordSent,
                    ' gRowsUpdated and gRowsAdded describe only the receipts handled before the
                    ' cancel was seen.
                    Exit Sub
                End If

                ' gRecordSent counts receipts attempted, not receipts stored. It is incremented
                ' before any SQL runs, so a receipt that fails still advances the progress count.
                gRecordSent = gRecordSent + 1

                'Check to see if the record exists.  If it does perform an update.  If it does not then perform an insert.
                sSubSQLString = ""
                ' The status text is the same for every receipt. The RecordEvent that follows
                ' carries the position within the run.
                RaiseEvent StatusEvent("Sending to database: ItemReceipt")
                ' Progress here uses the run-wide counters gRecordSent and gtotalRecord. The child
                ' passes below report per-receipt counts instead.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence query runs only when gSupportUserDataField is True, gAppendData
                ' is empty or a refresh is writing.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' TxnID is bound as a parameter rather than joined into the text, so quotes or
                    ' other characters in it do not change the statement.
                    sSQLString = "SELECT COUNT(*) FROM itemreceipt WHERE TxnID = @TxnID"
                    ' Runs on the shared connection oConnMySQL. This method neither opens nor
                    ' closes that connection, so it must already be open when MySQLServerPopulate
                    ' is called.
                    commandMySQL = New MySqlCommand(sSQLString, oConnMySQL)
                    ' This @TxnID belongs only to the existence-check command. The UPDATE further
                    ' down builds a new command and adds its own @TxnID.
                    commandMySQL.Parameters.AddWithValue("@TxnID", itemReceip.TxnID)
                    ' ExecuteScalar returns the first column of the first row, here the single
                    ' count. Example: one stored row with this TxnID gives 1, which takes the
                    ' update path, and no stored row gives 0, which takes the insert path.
                    iRecCount = commandMySQL.ExecuteScalar()
                    ' Released as soon as the count is read. commandMySQL is not a local of this
                    ' method, and it is reassigned to a new command for the statement that
                    ' follows.
                    commandMySQL.Dispose()
                End If

                ' Any count above zero takes the update path, so every row sharing this TxnID
                ' receives the same UPDATE.
                If iRecCount > 0 Then
                    '-----------------------
                    'DO AN UPDATE
                    '-----------------------

                    sSubSQLString = "UPDATE itemreceipt Set "

                    ' A new command is built for each statement, so parameters from the existence
                    ' query or from the previous receipt never reach this one.
                    commandMySQL = New MySqlCommand
                    ' Every parameter below is added inside this With block, and the command text
                    ' is assigned only at the end. Parameters are bound when the command executes,
                    ' so adding them before the text exists is fine.
                    With commandMySQL
                        ' On a new command the collection starts empty, so after Clear the
                        ' parameter list holds exactly the fields added below and nothing else.
                        .Parameters.Clear()

                        ' Throughout the update, an empty field leaves the stored column unchanged
                        ' rather than clearing it. A stored value can be overwritten this way but
                        ' never removed.
                        If itemReceip.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and throws
                            ' FormatException on text it cannot read. The Catch below then skips
                            ' this receipt, so neither an update nor an insert is stored for it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemReceip.TimeCreated))
                            ' Only this fragment lacks a leading comma. When TimeCreated is empty,
                            ' the first fragment appended is ",TimeModified=@TimeModified", giving
                            ' "UPDATE itemreceipt Set ,TimeModified=...". The Replace further down
                            ' turns that into "Set TimeModified=...".
                            sSubSQLString = sSubSQLString & "TimeCreated=@TimeCreated"
                        End If

                        If itemReceip.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemReceip.TimeModified))
                            ' Like TimeCreated, this is parsed with the current culture, whereas
                            ' the decimal fields use the invariant culture. Date fields and amount
                            ' fields therefore follow different parsing rules on the same machine.
                            sSubSQLString = sSubSQLString & ",TimeModified=@TimeModified"
                        End If

                        If itemReceip.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemReceip.EditSequence)
                            ' EditSequence is stored as the text received. ModRecords reads the
                            ' same property and replaces it from a fresh query when QuickBooks
                            ' answers with status 3200.
                            sSubSQLString = sSubSQLString & ",EditSequence=@EditSequence"
                        End If

                        If itemReceip.TxnNumber <> "" Then
                            ' Integer.Parse throws OverflowException above 2,147,483,647 and
                            ' FormatException on text that is not an integer. Either one skips the
                            ' whole receipt through the Catch below.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(itemReceip.TxnNumber))
                            ' The parameter holds an Integer, so MySQL receives a number rather
                            ' than text. Example: "00042" is parsed to 42, and the leading zeros
                            ' are not stored.
                            sSubSQLString = sSubSQLString & ",TxnNumber=@TxnNumber"
                        End If

                        If itemReceip.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", itemReceip.VendorRef_ListID)
                            ' The ListID and the FullName of each reference are checked
                            ' separately. An update can therefore overwrite the stored name while
                            ' keeping the stored ListID, or the other way round, depending on
                            ' which of the two is non-empty.
                            sSubSQLString = sSubSQLString & ",VendorRef_ListID=@VendorRef_ListID"
                        End If

                        If itemReceip.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", itemReceip.VendorRef_FullName)
                            sSubSQLString = sSubSQLString & ",VendorRef_FullName=@VendorRef_FullName"
                        End If

                        If itemReceip.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", itemReceip.APAccountRef_ListID)
                            ' Same rule as the vendor reference: each half of the account
                            ' reference is written only when its own text is non-empty.
                            sSubSQLString = sSubSQLString & ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If

                        If itemReceip.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", itemReceip.APAccountRef_FullName)
                            sSubSQLString = sSubSQLString & ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If

                        If itemReceip.TxnDate <> "" Then
                            ' A date-only text such as "2024-03-01" parses to midnight of that
                            ' day, so the DateTime parameter carries a zero time part.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(itemReceip.TxnDate))
                            sSubSQLString = sSubSQLString & ",TxnDate=@TxnDate"
                        End If

                        If itemReceip.TotalAmount <> "" Then
                            ' Convert.ToDecimal reads the text with the invariant culture, so
                            ' "12.50" becomes 12.5 on any machine.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemReceip.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            ' The decimal parameter is sent as a number. The invariant culture
                            ' also accepts a comma group separator, so "1,234.50" is read as
                            ' 1234.5. A currency symbol or letters in the text throw
                            ' FormatException.
                            sSubSQLString = sSubSQLString & ",TotalAmount=@TotalAmount"
                        End If

                        If itemReceip.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", itemReceip.CurrencyRef_ListID)
                            ' Currency ListID is copied as text. Whether a receipt carries a
                            ' currency at all depends on what the parse step filled in; an empty
                            ' value leaves the stored column as it is.
                            sSubSQLString = sSubSQLString & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If itemReceip.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", itemReceip.CurrencyRef_FullName)
                            sSubSQLString = sSubSQLString & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If itemReceip.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", itemReceip.LiabilityAccountRef_ListID)
                            ' Stored as text, unchanged. Together with the FullName below, it
                            ' follows the same independent-halves rule as the other references.
                            sSubSQLString = sSubSQLString & ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"
                        End If

                        If itemReceip.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", itemReceip.LiabilityAccountRef_FullName)
                            sSubSQLString = sSubSQLString & ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"
                        End If

                        If itemReceip.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(itemReceip.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            ' Parsed with the invariant culture, so "0.95" becomes 0.95 regardless
                            ' of the machine's regional settings.
                            sSubSQLString = sSubSQLString & ",ExchangeRate=@ExchangeRate"
                        End If

                        If itemReceip.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(itemReceip.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            ' Also parsed with the invariant culture. It is converted on its own
                            ' and is not checked against TotalAmount multiplied by ExchangeRate
                            ' anywhere in this method.
                            sSubSQLString = sSubSQLString & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        If itemReceip.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", itemReceip.RefNumber)
                            ' RefNumber stays text, so leading zeros survive here: "00123" is
                            ' stored as "00123", unlike TxnNumber above.
                            sSubSQLString = sSubSQLString & ",RefNumber=@RefNumber"
                        End If

                        If itemReceip.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", itemReceip.Memo)
                            ' Memo is bound as a parameter, so apostrophes or semicolons in it
                            ' reach the column as written and do not end or split the statement.
                            sSubSQLString = sSubSQLString & ",Memo=@Memo"
                        End If

                        If itemReceip.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any letter case
                            ' and with surrounding white space. Text such as "1" or "Y" throws
                            ' FormatException.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(itemReceip.IsTaxIncluded))
                            ' Example: "true" or " False " converts to the Boolean value, and the
                            ' parameter then carries a Boolean rather than text.
                            sSubSQLString = sSubSQLString & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        If itemReceip.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemReceip.SalesTaxCodeRef_ListID)
                            ' Sales tax code references follow the same pattern as the other
                            ' references: ListID and FullName are written independently.
                            sSubSQLString = sSubSQLString & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If itemReceip.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemReceip.SalesTaxCodeRef_FullName)
                            sSubSQLString = sSubSQLString & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        If itemReceip.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", itemReceip.CustomField1)
                            ' The fifteen custom-field blocks differ only in their number. Each
                            ' parameter name must match its own SET fragment exactly, because the
                            ' command resolves @CustomFieldN by name when it executes.
                            sSubSQLString = sSubSQLString & ",CustomField1=@CustomField1"
                        End If

                        If itemReceip.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", itemReceip.CustomField2)
                            sSubSQLString = sSubSQLString & ",CustomField2=@CustomField2"
                        End If

                        If itemReceip.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", itemReceip.CustomField3)
                            sSubSQLString = sSubSQLString & ",CustomField3=@CustomField3"
                        End If

                        If itemReceip.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", itemReceip.CustomField4)
                            sSubSQLString = sSubSQLString & ",CustomField4=@CustomField4"
                        End If

                        If itemReceip.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", itemReceip.CustomField5)
                            sSubSQLString = sSubSQLString & ",CustomField5=@CustomField5"
                        End If

                        If itemReceip.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", itemReceip.CustomField6)
                            ' As with the other custom fields, the value is sent as text, so any
                            ' number or date kept in a custom field reaches the column as written.
                            sSubSQLString = sSubSQLString & ",CustomField6=@CustomField6"
                        End If

                        If itemReceip.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", itemReceip.CustomField7)
                            sSubSQLString = sSubSQLString & ",CustomField7=@CustomField7"
                        End If

                        If itemReceip.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", itemReceip.CustomField8)
                            sSubSQLString = sSubSQLString & ",CustomField8=@CustomField8"
                        End If

                        If itemReceip.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", itemReceip.CustomField9)
                            sSubSQLString = sSubSQLString & ",CustomField9=@CustomField9"
                        End If

                        If itemReceip.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", itemReceip.CustomField10)
                            ' @CustomField10 through @CustomField15 are separate parameters from
                            ' @CustomField1. Renaming any of them means changing both the
                            ' AddWithValue name and the fragment on the next line.
                            sSubSQLString = sSubSQLString & ",CustomField10=@CustomField10"
                        End If

                        If itemReceip.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", itemReceip.CustomField11)
                            sSubSQLString = sSubSQLString & ",CustomField11=@CustomField11"
                        End If

                        If itemReceip.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", itemReceip.CustomField12)
                            sSubSQLString = sSubSQLString & ",CustomField12=@CustomField12"
                        End If

                        If itemReceip.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", itemReceip.CustomField13)
                            sSubSQLString = sSubSQLString & ",CustomField13=@CustomField13"
                        End If

                        If itemReceip.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", itemReceip.CustomField14)
                            sSubSQLString = sSubSQLString & ",CustomField14=@CustomField14"
                        End If

                        If itemReceip.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", itemReceip.CustomField15)
                            ' This is the last custom-field fragment in the update. ExternalGUID,
                            ' LSData and UserData follow it in the SET list.
                            sSubSQLString = sSubSQLString & ",CustomField15=@CustomField15"
                        End If

                        If itemReceip.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemReceip.ExternalGUID)
                            ' ExternalGUID is text and, like the other fields, leaves the stored
                            ' value as it is when empty.
                            sSubSQLString = sSubSQLString & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' LSData is always set to an empty string on update, whatever it held
                        ' before. The insert path never names this column.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is appended unconditionally, so the SET list is never empty.
                        ' Example: a receipt with every field empty builds "UPDATE itemreceipt Set
                        ' ,LSData=@LSData", and the Replace on the next line makes it "UPDATE
                        ' itemreceipt Set LSData=@LSData".
                        sSubSQLString = sSubSQLString & ",LSData=@LSData"
                        ' The Replace runs after LSData, so by this point at least one fragment
                        ' exists. It changes text only when the first fragment came with a leading
                        ' comma, that is, when TimeCreated was empty; otherwise "Set TimeCreated"
                        ' has no "Set ," to match.
                        sSubSQLString = sSubSQLString.Replace("Set ,", "Set ")

                        If itemReceip.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemReceip.UserData)
                            ' UserData is appended after the Replace and always carries its comma,
                            ' which then follows ",LSData=@LSData". Example final text: "UPDATE
                            ' itemreceipt Set
                            ' TimeCreated=@TimeCreated,...,LSData=@LSData,UserData=@UserData WHERE
                            ' TxnID=@TxnID".
                            sSubSQLString = sSubSQLString & ",UserData=@UserData"
                        End If


                        ' The WHERE clause ends the statement, so it must be appended after every
                        ' SET fragment. It is always added, so an empty TxnID matches no row.
                        .Parameters.AddWithValue("@TxnID", If(itemReceip.TxnID, ""))
                        ' If(...) turns a Nothing TxnID into "", so the parameter always has a
                        ' value to bind, even when the receipt object carries no TxnID.
                        sSubSQLString = sSubSQLString & " WHERE TxnID=@TxnID"

                        ' Every statement shares the single connection oConnMySQL, and no
                        ' transaction is opened here. Each statement stands on its own, so earlier
                        ' ones stay written when a later one fails.
                        .Connection = oConnMySQL
                        ' Text is the default command type. Setting it makes it explicit that
                        ' sSubSQLString is a plain SQL statement and not a stored procedure name.
                        .CommandType = CommandType.Text
                        ' The finished text is assigned last, after every fragment and the WHERE
                        ' clause have been appended.
                        .CommandText = sSubSQLString
                    End With

                    ' The affected-row count is not read, so gRowsUpdated counts updates that ran,
                    ' even when no row matched.
                    commandMySQL.ExecuteNonQuery()

                    ' Reached only when ExecuteNonQuery returned. If it threw, the Catch below
                    ' disposes the command instead.
                    commandMySQL.Dispose()

                    ' Reached only when the UPDATE ran without throwing.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    '-----------------------
                    'DO AN INSERT
                    '-----------------------

                    sColList = ""
                    ' Both lists are emptied for the insert, so nothing from an earlier receipt's
                    ' insert reaches this one.
                    sValueList = ""

                    ' The insert builds two lists in step: sColList names the columns and
                    ' sValueList holds the matching placeholders, in the same order. Only TxnID is
                    ' written without a leading comma, so the lists start cleanly when TxnID is
                    ' non-empty. Example: with TxnID, TimeCreated and Memo set, the text becomes
                    ' "INSERT INTO itemreceipt ( TxnID,TimeCreated,Memo ) VALUES (
                    ' @TxnID,@TimeCreated,@Memo )".
                    sSubSQLString = "INSERT INTO itemreceipt ( "

                    ' A new command for the INSERT, so none of the parameters added by the
                    ' existence check, or by an earlier receipt, are present.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        ' As in the update, Clear on a new command leaves exactly the parameters
                        ' added below.
                        .Parameters.Clear()

                        ' Fields with empty text are left out of the insert entirely, so those
                        ' columns take their table defaults.
                        If itemReceip.TxnID <> "" Then
                            ' The insert writes the receipt's own TxnID as given. Unlike the
                            ' update, there is no If(..., "") here, because the block is skipped
                            ' entirely when TxnID is empty.
                            .Parameters.AddWithValue("@TxnID", itemReceip.TxnID)
                            sColList = sColList & "TxnID"
                            sValueList = sValueList & "@TxnID"
                        End If

                        If itemReceip.TimeCreated <> "" Then
                            ' Parsed exactly as in the update path, so an unreadable date fails
                            ' the insert just as it would fail the update, and the receipt lands
                            ' in failedReceipts.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemReceip.TimeCreated))
                            sColList = sColList & ",TimeCreated"
                            sValueList = sValueList & ",@TimeCreated"
                        End If

                        If itemReceip.TimeModified <> "" Then
                            ' TimeModified is placed second in the column list, matching its
                            ' position in the VALUES list on the next line.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemReceip.TimeModified))
                            sColList = sColList & ",TimeModified"
                            sValueList = sValueList & ",@TimeModified"
                        End If

                        If itemReceip.EditSequence <> "" Then
                            ' EditSequence is copied as text, as in the update.
                            .Parameters.AddWithValue("@EditSequence", itemReceip.EditSequence)
                            sColList = sColList & ",EditSequence"
                            sValueList = sValueList & ",@EditSequence"
                        End If

                        If itemReceip.TxnNumber <> "" Then
                            ' These parse rules match the update path. The two paths must stay in
                            ' step so a receipt stores the same typed values whether it is
                            ' inserted or updated.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(itemReceip.TxnNumber))
                            ' Example: TxnNumber "42" appends ",TxnNumber" to the columns and
                            ' ",@TxnNumber" to the values, keeping both lists aligned.
                            sColList = sColList & ",TxnNumber"
                            sValueList = sValueList & ",@TxnNumber"
                        End If

                        If itemReceip.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", itemReceip.VendorRef_ListID)
                            sColList = sColList & ",VendorRef_ListID"
                            ' Each reference half is optional in the insert too. A column left out
                            ' takes whatever default the table defines.
                            sValueList = sValueList & ",@VendorRef_ListID"
                        End If

                        If itemReceip.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", itemReceip.VendorRef_FullName)
                            sColList = sColList & ",VendorRef_FullName"
                            sValueList = sValueList & ",@VendorRef_FullName"
                        End If

                        If itemReceip.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", itemReceip.APAccountRef_ListID)
                            sColList = sColList & ",APAccountRef_ListID"
                            sValueList = sValueList & ",@APAccountRef_ListID"
                        End If

                        If itemReceip.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", itemReceip.APAccountRef_FullName)
                            sColList = sColList & ",APAccountRef_FullName"
                            ' The account FullName is written only when present, independent of
                            ' the account ListID above.
                            sValueList = sValueList & ",@APAccountRef_FullName"
                        End If

                        If itemReceip.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(itemReceip.TxnDate))
                            sColList = sColList & ",TxnDate"
                            ' Same culture rule as the update: current culture for dates,
                            ' invariant culture for decimals.
                            sValueList = sValueList & ",@TxnDate"
                        End If

                        If itemReceip.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemReceip.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sColList = sColList & ",TotalAmount"
                            ' Example: "12.50" becomes the decimal 12.5 and fills the TotalAmount
                            ' column through @TotalAmount.
                            sValueList = sValueList & ",@TotalAmount"
                        End If

                        If itemReceip.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", itemReceip.CurrencyRef_ListID)
                            sColList = sColList & ",CurrencyRef_ListID"
                            ' Currency references are optional. A receipt without one simply
                            ' leaves these columns out of the statement.
                            sValueList = sValueList & ",@CurrencyRef_ListID"
                        End If

                        If itemReceip.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", itemReceip.CurrencyRef_FullName)
                            sColList = sColList & ",CurrencyRef_FullName"
                            sValueList = sValueList & ",@CurrencyRef_FullName"
                        End If

                        If itemReceip.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", itemReceip.LiabilityAccountRef_ListID)
                            sColList = sColList & ",LiabilityAccountRef_ListID"
                            sValueList = sValueList & ",@LiabilityAccountRef_ListID"
                        End If

                        If itemReceip.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", itemReceip.LiabilityAccountRef_FullName)
                            sColList = sColList & ",LiabilityAccountRef_FullName"
                            sValueList = sValueList & ",@LiabilityAccountRef_FullName"
                        End If

                        If itemReceip.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(itemReceip.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sColList = sColList & ",ExchangeRate"
                            ' Invariant-culture parse, matching the update path, so an insert and
                            ' a later update of the same receipt store the same number.
                            sValueList = sValueList & ",@ExchangeRate"
                        End If

                        If itemReceip.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(itemReceip.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sColList = sColList & ",TotalAmountInHomeCurrency"
                            ' Converted separately from TotalAmount and ExchangeRate; this method
                            ' does not compare the three values.
                            sValueList = sValueList & ",@TotalAmountInHomeCurrency"
                        End If

                        If itemReceip.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", itemReceip.RefNumber)
                            sColList = sColList & ",RefNumber"
                            ' Kept as text, so leading zeros in RefNumber survive the insert as
                            ' they do the update.
                            sValueList = sValueList & ",@RefNumber"
                        End If

                        If itemReceip.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", itemReceip.Memo)
                            sColList = sColList & ",Memo"
                            ' Bound as a parameter, so any character in the memo reaches the
                            ' column as written.
                            sValueList = sValueList & ",@Memo"
                        End If

                        If itemReceip.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(itemReceip.IsTaxIncluded))
                            sColList = sColList & ",IsTaxIncluded"
                            ' The same Convert.ToBoolean rule as in the update: only "True" or
                            ' "False" text is accepted, and anything else throws and skips this
                            ' receipt.
                            sValueList = sValueList & ",@IsTaxIncluded"
                        End If

                        If itemReceip.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemReceip.SalesTaxCodeRef_ListID)
                            sColList = sColList & ",SalesTaxCodeRef_ListID"
                            sValueList = sValueList & ",@SalesTaxCodeRef_ListID"
                        End If

                        If itemReceip.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemReceip.SalesTaxCodeRef_FullName)
                            sColList = sColList & ",SalesTaxCodeRef_FullName"
                            ' The last reference pair before ExternalGUID and the custom fields.
                            sValueList = sValueList & ",@SalesTaxCodeRef_FullName"
                        End If

                        ' ExternalGUID comes before the custom fields here but after them in the
                        ' update. The order only affects the column list, since parameters are
                        ' matched by name.
                        If itemReceip.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemReceip.ExternalGUID)
                            sColList = sColList & ",ExternalGUID"
                            sValueList = sValueList & ",@ExternalGUID"
                        End If

                        If itemReceip.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", itemReceip.CustomField1)
                            sColList = sColList & ",CustomField1"
                            ' Custom fields in the insert use the same parameter names as in the
                            ' update. A name changed in one path must be changed in the other as
                            ' well.
                            sValueList = sValueList & ",@CustomField1"
                        End If

                        If itemReceip.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", itemReceip.CustomField2)
                            sColList = sColList & ",CustomField2"
                            sValueList = sValueList & ",@CustomField2"
                        End If

                        If itemReceip.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", itemReceip.CustomField3)
                            sColList = sColList & ",CustomField3"
                            sValueList = sValueList & ",@CustomField3"
                        End If

                        If itemReceip.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", itemReceip.CustomField4)
                            sColList = sColList & ",CustomField4"
                            sValueList = sValueList & ",@CustomField4"
                        End If

                        If itemReceip.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", itemReceip.CustomField5)
                            sColList = sColList & ",CustomField5"
                            sValueList = sValueList & ",@CustomField5"
                        End If

                        If itemReceip.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", itemReceip.CustomField6)
                            sColList = sColList & ",CustomField6"
                            sValueList = sValueList & ",@CustomField6"
                        End If

                        If itemReceip.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", itemReceip.CustomField7)
                            sColList = sColList & ",CustomField7"
                            sValueList = sValueList & ",@CustomField7"
                        End If

                        If itemReceip.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", itemReceip.CustomField8)
                            sColList = sColList & ",CustomField8"
                            sValueList = sValueList & ",@CustomField8"
                        End If

                        If itemReceip.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", itemReceip.CustomField9)
                            sColList = sColList & ",CustomField9"
                            sValueList = sValueList & ",@CustomField9"
                        End If

                        If itemReceip.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", itemReceip.CustomField10)
                            sColList = sColList & ",CustomField10"
                            ' Every custom-field block appends to both lists together. Dropping
                            ' either line would misalign columns and values for every field after
                            ' it.
                            sValueList = sValueList & ",@CustomField10"
                        End If

                        If itemReceip.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", itemReceip.CustomField11)
                            sColList = sColList & ",CustomField11"
                            sValueList = sValueList & ",@CustomField11"
                        End If

                        If itemReceip.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", itemReceip.CustomField12)
                            sColList = sColList & ",CustomField12"
                            sValueList = sValueList & ",@CustomField12"
                        End If

                        If itemReceip.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", itemReceip.CustomField13)
                            sColList = sColList & ",CustomField13"
                            sValueList = sValueList & ",@CustomField13"
                        End If

                        If itemReceip.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", itemReceip.CustomField14)
                            sColList = sColList & ",CustomField14"
                            sValueList = sValueList & ",@CustomField14"
                        End If

                        If itemReceip.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", itemReceip.CustomField15)
                            sColList = sColList & ",CustomField15"
                            ' CustomField15 is the last custom field. Only UserData follows it
                            ' before the lists are joined.
                            sValueList = sValueList & ",@CustomField15"
                        End If

                        If itemReceip.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemReceip.UserData)
                            sColList = sColList & ",UserData"
                            ' In ModRecords' refresh, only the first receipt of the list is given
                            ' gUserData. Other receipts in the same list reach this point with
                            ' whatever UserData they already held, and an empty value leaves the
                            ' column out.
                            sValueList = sValueList & ",@UserData"
                        End If

                        ' The column and value lists are joined only after every field has been
                        ' checked. Adding a field therefore means adding to both lists in the same
                        ' block.
                        sSubSQLString = sSubSQLString & sColList & " ) VALUES ( " & sValueList & " )"

                        ' The INSERT runs on the same open connection as every other statement in
                        ' this method.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' The assembled text looks like "INSERT INTO itemreceipt ( TxnID,... )
                        ' VALUES ( @TxnID,... )", with every named placeholder supplied by a
                        ' parameter added above.
                        .CommandText = sSubSQLString
                    End With

                    ' If this throws, for example from a MySQL constraint, the Catch records the
                    ' receipt in failedReceipts and gRowsAdded is not incremented.
                    commandMySQL.ExecuteNonQuery()

                    ' Released only after a successful insert. On failure the Catch disposes it.
                    commandMySQL.Dispose()

                    ' Reached only when the INSERT ran without throwing.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The same receipt object from _itemReceipList is stored, so the later Contains
                ' check finds it through Equals on that same instance.
                failedReceipts.Add(itemReceip)
                ' A throw skips the Dispose that follows ExecuteNonQuery, so the command that was
                ' current when the error happened is released here.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The logged text is the SQL with @ placeholders, not the values. The receipt can
                ' be traced through the TxnID in the message.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & itemReceip.TxnID & ". " & sSubSQLString & " " & ex.Message, gMyName, False)
                ' The failure is also recorded under TableNameQB, and the receipt loop continues.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next                                                                             'For Each ItemReceipt

        ' The child passes run only when gSupportSubTablesPopulate is True. Each pass walks the
        ' whole list again, whether or not that receipt's header write succeeded.
        If gSupportSubTablesPopulate = True Then
            ' The linked-transaction pass walks the receipts in the same order as the header pass.
            For Each itemReceip As ItemReceipt In _itemReceipList
                ' Stored rows are rewritten only when the receipt carries at least one linked
                ' transaction. With an empty list, the rows already in linkedtxnret are only
                ' deleted.
                If itemReceip.linkedTxnList.Count > 0 Then
                    ' This Try covers the cancel check, the transaction start, the delete and
                    ' every line insert, so a failure in any of them reaches the same Catch and
                    ' rollback.
                    Try
                        ' Cancellation is checked once per receipt that has children, not once per
                        ' line. The lines of the receipt in progress are finished before a cancel
                        ' is seen.
                        If gCancel = True Then
                            ' CancelEvent is raised here only for receipts that have linked
                            ' transactions, because the check sits inside the Count > 0 branch.
                            RaiseEvent CancelEvent()
                            ' The cancel check runs before START TRANSACTION, so leaving here
                            ' never leaves a transaction open for this receipt.
                            Exit Sub
                        End If

                        ' Deleting before inserting makes this a replacement rather than an
                        ' addition: running the same receipt twice still leaves one copy of each
                        ' line. The delete is keyed by the receipt's TxnID.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete runs after START TRANSACTION, so the rollback in the Catch
                        ' covers it as well as the inserts that follow.
                        DeleteChildRecordFromDB("linkedtxnret", itemReceip.TxnID)
                        ' Raised once per receipt that has linked transactions, before its lines
                        ' are written.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' count and countAll restart for each receipt, so RecordEvent shows
                        ' progress within this receipt's lines only. Example: a receipt with 3
                        ' linked transactions reports 1/3, 2/3, 3/3.
                        Dim count As Long = 0
                        ' Count is an Integer and widens to Long without loss, so RecordEvent
                        ' receives the same number.
                        Dim countAll As Long = itemReceip.linkedTxnList.Count
                        ' Lines are inserted in list order, one INSERT statement each.
                        For Each linkedTxnRet As LinkedTxn In itemReceip.linkedTxnList
                            count = count + 1
                            ' Raised before the line is written, so a line that fails has already
                            ' been counted in the progress shown.
                            RaiseEvent RecordEvent(count, countAll)

                            ' Reset for each line. Without this, the second line's column list
                            ' would begin with the first line's columns.
                            sColList = ""
                            sValueList = ""

                            ' The statement text is also reset for each line, so the Catch logs
                            ' only the line that failed.
                            sSubSQLString = "INSERT INTO linkedtxnret ( "

                            ' A new command per line, so parameter names such as @TxnID never
                            ' collide with the previous line's parameters.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                ' The collection is empty on the new command, so after Clear it
                                ' holds only this line's parameters.
                                .Parameters.Clear()

                                ' This follows the header insert's pattern: only the first column
                                ' has no leading comma, so the list starts cleanly when TxnID is
                                ' non-empty.
                                If linkedTxnRet.TxnID <> "" Then
                                    ' This is the line object's own TxnID, which need not equal
                                    ' the receipt's TxnID used for the delete above.
                                    .Parameters.AddWithValue("@TxnID", linkedTxnRet.TxnID)
                                    sColList = sColList & "TxnID"
                                    sValueList = sValueList & "@TxnID"
                                End If

                                If linkedTxnRet.TxnType <> "" Then
                                    ' TxnType is copied as text, unchanged.
                                    .Parameters.AddWithValue("@TxnType", linkedTxnRet.TxnType)
                                    sColList = sColList & ",TxnType"
                                    sValueList = sValueList & ",@TxnType"
                                End If

                                If linkedTxnRet.TxnDate <> "" Then
                                    ' Parsed with the current culture, like the header dates.
                                    ' Unreadable text throws and sends the whole receipt's pass to
                                    ' the rollback.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedTxnRet.TxnDate))
                                    sColList = sColList & ",TxnDate"
                                    sValueList = sValueList & ",@TxnDate"
                                End If

                                If linkedTxnRet.RefNumber <> "" Then
                                    ' RefNumber of the linked transaction, kept as text.
                                    .Parameters.AddWithValue("@RefNumber", linkedTxnRet.RefNumber)
                                    sColList = sColList & ",RefNumber"
                                    sValueList = sValueList & ",@RefNumber"
                                End If

                                If linkedTxnRet.LinkType <> "" Then
                                    ' LinkType is copied as text, unchanged.
                                    .Parameters.AddWithValue("@LinkType", linkedTxnRet.LinkType)
                                    sColList = sColList & ",LinkType"
                                    sValueList = sValueList & ",@LinkType"
                                End If

                                If linkedTxnRet.Amount <> "" Then
                                    ' Invariant-culture parse. Example: "-25.00" becomes -25,
                                    ' since a leading minus sign is accepted.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedTxnRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sColList = sColList & ",Amount"
                                    sValueList = sValueList & ",@Amount"
                                End If

                                ' PARENT_IDKEY is taken from the line object as given; this code
                                ' does not fill it from the receipt's TxnID.
                                If linkedTxnRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", linkedTxnRet.PARENT_IDKEY)
                                    sColList = sColList & ",PARENT_IDKEY"
                                    sValueList = sValueList & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks an absent sequence number; any other value, including
                                ' 0, is written. ToString sends it as text, and MySQL converts it
                                ' to the column type.
                                If linkedTxnRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", linkedTxnRet.SeqNum.ToString)
                                    sColList = sColList & ",SeqNum"
                                    sValueList = sValueList & ",@SeqNum"
                                End If

                                ' Example: a line with TxnID, TxnType, Amount and SeqNum 0 builds
                                ' "INSERT INTO linkedtxnret ( TxnID,TxnType,Amount,SeqNum ) VALUES
                                ' ( @TxnID,@TxnType,@Amount,@SeqNum )".
                                sSubSQLString = sSubSQLString & sColList & " ) VALUES ( " & sValueList & " )"

                                ' Child inserts share oConnMySQL with the START TRANSACTION text
                                ' sent just before, which is what places them inside the same
                                ' transaction.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                ' The text is assigned after all columns are known, as in the
                                ' header insert.
                                .CommandText = sSubSQLString
                            End With

                            ' The Try wraps the whole line loop, so a failure on one line abandons
                            ' the remaining lines of this receipt. The receipt's delete and the
                            ' lines inserted before the failure are then rolled back in the Catch.
                            commandMySQL.ExecuteNonQuery()

                            ' Disposed after each line. The loop then builds a new command for the
                            ' next line.
                            commandMySQL.Dispose()

                        Next
                        ' Reached only when every line of this receipt was inserted without
                        ' throwing, so the delete and all the inserts are committed together.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        ' Also reached when START TRANSACTION or the delete threw, so
                        ' RollbackMySQLTxn runs whichever step failed.
                        RollbackMySQLTxn()
                        ' The logged SQL belongs to the failing line, while the TxnID belongs to
                        ' the parent receipt.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & itemReceip.TxnID & ". " & sSubSQLString & " " & ex.Message, gMyName, False)
                        ' After recording the error, the loop moves to the next receipt, which
                        ' starts its own transaction.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete runs outside any Try in this method, so an exception here leaves
                    ' MySQLServerPopulate and is handled by the Catch in SendResponseToDatabase,
                    ' and the passes after it are not run.
                    DeleteChildRecordFromDB("linkedtxnret", itemReceip.TxnID)
                End If
            Next                                                                             'For Each item in ItemReceipt

            ' The expense pass starts only after every receipt's linked transactions have been
            ' handled.
            For Each itemReceip As ItemReceipt In _itemReceipList
                ' As with linked transactions, an empty expense list only deletes the stored
                ' expenselineret rows.
                If itemReceip.expenseLineRetList.Count > 0 Then
                    ' One Try per receipt, so a failure in one receipt's expense lines does not
                    ' stop the next receipt's.
                    Try
                        ' The same cancel rule as the linked-transaction pass: it is checked once
                        ' per receipt that has expense lines, before its transaction starts.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Keyed by the receipt's TxnID, as for the linked transactions.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete and the inserts that follow are covered by the same
                        ' transaction and rollback.
                        DeleteChildRecordFromDB("expenselineret", itemReceip.TxnID)
                        ' Raised once per receipt with expense lines.
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                        Dim count As Long = 0
                        ' countAll is fixed before the loop, so RecordEvent reports k of n for
                        ' this receipt's expense lines.
                        Dim countAll As Long = itemReceip.expenseLineRetList.Count
                        ' Expense lines are inserted in list order.
                        For Each expenseLineRet As ExpenseLineRet In itemReceip.expenseLineRetList
                            count = count + 1
                            RaiseEvent RecordEvent(count, countAll)

                            ' Reset per line so columns never carry over between expense lines.
                            sColList = ""
                            sValueList = ""

                            ' Reset per line, so the logged SQL in the Catch is that of the
                            ' failing expense line.
                            sSubSQLString = "INSERT INTO expenselineret ( "

                            ' A new command per expense line keeps its parameters separate from
                            ' the previous line's.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                ' Leaves the new command with only this line's parameters.
                                .Parameters.Clear()

                                ' TxnLineID is the only column here written without a leading
                                ' comma, so the list starts cleanly when it is non-empty.
                                If expenseLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", expenseLineRet.TxnLineID)
                                    sColList = sColList & "TxnLineID"
                                    sValueList = sValueList & "@TxnLineID"
                                End If

                                If expenseLineRet.AccountRef_ListID <> "" Then
                                    ' The account reference is copied as text; ListID and FullName
                                    ' are checked separately.
                                    .Parameters.AddWithValue("@AccountRef_ListID", expenseLineRet.AccountRef_ListID)
                                    sColList = sColList & ",AccountRef_ListID"
                                    sValueList = sValueList & ",@AccountRef_ListID"
                                End If

                                If expenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", expenseLineRet.AccountRef_FullName)
                                    sColList = sColList & ",AccountRef_FullName"
                                    sValueList = sValueList & ",@AccountRef_FullName"
                                End If

                                If expenseLineRet.Amount <> "" Then
                                    ' Invariant-culture parse. Example: "100" becomes 100, and
                                    ' "1e3" throws, because the default number style does not
                                    ' allow an exponent.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(expenseLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sColList = sColList & ",Amount"
                                    sValueList = sValueList & ",@Amount"
                                End If

                                If expenseLineRet.Memo <> "" Then
                                    ' The line memo is bound as a parameter, like the header memo.
                                    .Parameters.AddWithValue("@Memo", expenseLineRet.Memo)
                                    sColList = sColList & ",Memo"
                                    sValueList = sValueList & ",@Memo"
                                End If

                                If expenseLineRet.CustomerRef_ListID <> "" Then
                                    ' The customer reference halves are written independently, so
                                    ' either may be present alone.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", expenseLineRet.CustomerRef_ListID)
                                    sColList = sColList & ",CustomerRef_ListID"
                                    sValueList = sValueList & ",@CustomerRef_ListID"
                                End If

                                If expenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", expenseLineRet.CustomerRef_FullName)
                                    sColList = sColList & ",CustomerRef_FullName"
                                    sValueList = sValueList & ",@CustomerRef_FullName"
                                End If

                                If expenseLineRet.ClassRef_ListID <> "" Then
                                    ' The class reference follows the same independent-halves
                                    ' rule.
                                    .Parameters.AddWithValue("@ClassRef_ListID", expenseLineRet.ClassRef_ListID)
                                    sColList = sColList & ",ClassRef_ListID"
                                    sValueList = sValueList & ",@ClassRef_ListID"
                                End If

                                If expenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", expenseLineRet.ClassRef_FullName)
                                    sColList = sColList & ",ClassRef_FullName"
                                    sValueList = sValueList & ",@ClassRef_FullName"
                                End If

                                If expenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The sales tax code reference on the expense line is separate
                                    ' from the header's.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", expenseLineRet.SalesTaxCodeRef_ListID)
                                    sColList = sColList & ",SalesTaxCodeRef_ListID"
                                    sValueList = sValueList & ",@SalesTaxCodeRef_ListID"
                                End If

                                If expenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", expenseLineRet.SalesTaxCodeRef_FullName)
                                    sColList = sColList & ",SalesTaxCodeRef_FullName"
                                    sValueList = sValueList & ",@SalesTaxCodeRef_FullName"
                                End If

                                If expenseLineRet.BillableStatus <> "" Then
                                    ' BillableStatus is stored as the text received; no mapping to
                                    ' other values is done here.
                                    .Parameters.AddWithValue("@BillableStatus", expenseLineRet.BillableStatus)
                                    sColList = sColList & ",BillableStatus"
                                    sValueList = sValueList & ",@BillableStatus"
                                End If

                                If expenseLineRet.SalesRepRef_ListID <> "" Then
                                    ' The sales rep reference halves are written independently.
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", expenseLineRet.SalesRepRef_ListID)
                                    sColList = sColList & ",SalesRepRef_ListID"
                                    sValueList = sValueList & ",@SalesRepRef_ListID"
                                End If

                                If expenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", expenseLineRet.SalesRepRef_FullName)
                                    sColList = sColList & ",SalesRepRef_FullName"
                                    sValueList = sValueList & ",@SalesRepRef_FullName"
                                End If

                                If expenseLineRet.CustomField1 <> "" Then
                                    ' The expense-line custom fields use the same @CustomFieldN
                                    ' names as the header, but on a separate command, so they do
                                    ' not clash.
                                    .Parameters.AddWithValue("@CustomField1", expenseLineRet.CustomField1)
                                    sColList = sColList & ",CustomField1"
                                    sValueList = sValueList & ",@CustomField1"
                                End If

                                If expenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", expenseLineRet.CustomField2)
                                    sColList = sColList & ",CustomField2"
                                    sValueList = sValueList & ",@CustomField2"
                                End If

                                If expenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", expenseLineRet.CustomField3)
                                    sColList = sColList & ",CustomField3"
                                    sValueList = sValueList & ",@CustomField3"
                                End If

                                If expenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", expenseLineRet.CustomField4)
                                    sColList = sColList & ",CustomField4"
                                    sValueList = sValueList & ",@CustomField4"
                                End If

                                If expenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", expenseLineRet.CustomField5)
                                    sColList = sColList & ",CustomField5"
                                    sValueList = sValueList & ",@CustomField5"
                                End If

                                If expenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", expenseLineRet.CustomField6)
                                    sColList = sColList & ",CustomField6"
                                    sValueList = sValueList & ",@CustomField6"
                                End If

                                If expenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", expenseLineRet.CustomField7)
                                    sColList = sColList & ",CustomField7"
                                    sValueList = sValueList & ",@CustomField7"
                                End If

                                If expenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", expenseLineRet.CustomField8)
                                    sColList = sColList & ",CustomField8"
                                    sValueList = sValueList & ",@CustomField8"
                                End If

                                If expenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", expenseLineRet.CustomField9)
                                    sColList = sColList & ",CustomField9"
                                    sValueList = sValueList & ",@CustomField9"
                                End If

                                If expenseLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", expenseLineRet.CustomField10)
                                    sColList = sColList & ",CustomField10"
                                    sValueList = sValueList & ",@CustomField10"
                                End If

                                If expenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", expenseLineRet.CustomField11)
                                    sColList = sColList & ",CustomField11"
                                    sValueList = sValueList & ",@CustomField11"
                                End If

                                If expenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", expenseLineRet.CustomField12)
                                    sColList = sColList & ",CustomField12"
                                    sValueList = sValueList & ",@CustomField12"
                                End If

                                If expenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", expenseLineRet.CustomField13)
                                    sColList = sColList & ",CustomField13"
                                    sValueList = sValueList & ",@CustomField13"
                                End If

                                If expenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", expenseLineRet.CustomField14)
                                    sColList = sColList & ",CustomField14"
                                    sValueList = sValueList & ",@CustomField14"
                                End If

                                If expenseLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", expenseLineRet.CustomField15)
                                    sColList = sColList & ",CustomField15"
                                    sValueList = sValueList & ",@CustomField15"
                                End If

                                If expenseLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the expense line as given, as for
                                    ' linked transactions.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", expenseLineRet.PARENT_IDKEY)
                                    sColList = sColList & ",PARENT_IDKEY"
                                    sValueList = sValueList & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks an absent sequence number here too; any other value,
                                ' including 0, is sent as text.
                                If expenseLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", expenseLineRet.SeqNum.ToString)
                                    sColList = sColList & ",SeqNum"
                                    sValueList = sValueList & ",@SeqNum"
                                End If

                                ' Example: a line with TxnLineID, Amount "40" and SeqNum 2 builds
                                ' "INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@SeqNum )".
                                sSubSQLString = sSubSQLString & sColList & " ) VALUES ( " & sValueList & " )"

                                ' Runs on the shared connection, inside the transaction started
                                ' for this receipt.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSubSQLString
                            End With

                            ' A failing line ends this receipt's expense pass, and the pass is
                            ' rolled back as in the linked-transaction pass.
                            commandMySQL.ExecuteNonQuery()

                            ' Released after each successful line. On a throw, the command is left
                            ' to the Catch below, which does not dispose it.
                            commandMySQL.Dispose()

                        Next
                        ' Commits the delete and every expense line of this receipt together.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        ' Undoes this receipt's expense delete and any expense lines already
                        ' inserted.
                        RollbackMySQLTxn()
                        ' TxnID is the parent receipt's; the SQL text is that of the failing
                        ' expense line.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & itemReceip.TxnID & ". " & sSubSQLString & " " & ex.Message, gMyName, False)
                        ' Recorded under TableNameQB, the same table name as for header failures.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Outside any Try, like the linked-transaction delete, so a failure here
                    ' leaves the method.
                    DeleteChildRecordFromDB("expenselineret", itemReceip.TxnID)
                End If
            Next                                                                             'For Each item in ItemReceipt

            ' The item-line pass runs after the expense pass, and before the group pass.
            For Each itemReceip As ItemReceipt In _itemReceipList
                ' This pass rewrites itemlineret rows for lines at receipt level. Lines nested
                ' inside item groups are written in the group pass below, under their group's
                ' TxnLineID.
                If itemReceip.itemLineRetList.Count > 0 Then
                    ' One Try per receipt, so one receipt's failed item lines do not stop the next
                    ' receipt's.
                    Try
                        ' Checked once per receipt that has item lines, before its transaction
                        ' starts.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Keyed by the receipt's TxnID. Nested group lines are deleted separately,
                        ' by group TxnLineID, in the group pass.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete and the inserts below share one transaction.
                        DeleteChildRecordFromDB("itemlineret", itemReceip.TxnID)
                        ' Raised once per receipt with item lines.
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                        Dim count As Long = 0
                        ' Counts only receipt-level lines. Lines inside groups are not part of
                        ' this total.
                        Dim countAll As Long = itemReceip.itemLineRetList.Count
                        ' Receipt-level lines are inserted in list order.
                        For Each itemLineRet As ItemLineRet In itemReceip.itemLineRetList
                            count = count + 1
                            RaiseEvent RecordEvent(count, countAll)

                            ' Reset per line so columns never carry over.
                            sColList = ""
                            sValueList = ""

                            ' Reset per line, so the Catch logs only the failing line's SQL.
                            sSubSQLString = "INSERT INTO itemlineret ( "

                            ' A new command per line.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                If itemLineRet.TxnLineID <> "" Then
                                    ' TxnLineID is the only column without a leading comma in this
                                    ' list.
                                    .Parameters.AddWithValue("@TxnLineID", itemLineRet.TxnLineID)
                                    sColList = sColList & "TxnLineID"
                                    sValueList = sValueList & "@TxnLineID"
                                End If

                                If itemLineRet.ItemRef_ListID <> "" Then
                                    ' The item reference halves are written independently.
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemLineRet.ItemRef_ListID)
                                    sColList = sColList & ",ItemRef_ListID"
                                    sValueList = sValueList & ",@ItemRef_ListID"
                                End If

                                If itemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemLineRet.ItemRef_FullName)
                                    sColList = sColList & ",ItemRef_FullName"
                                    sValueList = sValueList & ",@ItemRef_FullName"
                                End If

                                If itemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineRet.SalesRepRef_ListID)
                                    sColList = sColList & ",SalesRepRef_ListID"
                                    sValueList = sValueList & ",@SalesRepRef_ListID"
                                End If

                                If itemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineRet.SalesRepRef_FullName)
                                    sColList = sColList & ",SalesRepRef_FullName"
                                    sValueList = sValueList & ",@SalesRepRef_FullName"
                                End If

                                If itemLineRet.InvSiteRef_ListID <> "" Then
                                    ' The inventory site reference is copied as text, when
                                    ' present.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineRet.InvSiteRef_ListID)
                                    sColList = sColList & ",InvSiteRef_ListID"
                                    sValueList = sValueList & ",@InvSiteRef_ListID"
                                End If

                                If itemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineRet.InvSiteRef_FullName)
                                    sColList = sColList & ",InvSiteRef_FullName"
                                    sValueList = sValueList & ",@InvSiteRef_FullName"
                                End If

                                If itemLineRet.InvSiteLocRef_ListID <> "" Then
                                    ' The site location reference is likewise optional, each half
                                    ' on its own.
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineRet.InvSiteLocRef_ListID)
                                    sColList = sColList & ",InvSiteLocRef_ListID"
                                    sValueList = sValueList & ",@InvSiteLocRef_ListID"
                                End If

                                If itemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineRet.InvSiteLocRef_FullName)
                                    sColList = sColList & ",InvSiteLocRef_FullName"
                                    sValueList = sValueList & ",@InvSiteLocRef_FullName"
                                End If

                                If itemLineRet.SerialNumber <> "" Then
                                    ' The serial number is kept as text, so leading zeros or
                                    ' letters survive.
                                    .Parameters.AddWithValue("@SerialNumber", itemLineRet.SerialNumber)
                                    sColList = sColList & ",SerialNumber"
                                    sValueList = sValueList & ",@SerialNumber"
                                End If

                                If itemLineRet.LotNumber <> "" Then
                                    ' The lot number is kept as text, like the serial number.
                                    .Parameters.AddWithValue("@LotNumber", itemLineRet.LotNumber)
                                    sColList = sColList & ",LotNumber"
                                    sValueList = sValueList & ",@LotNumber"
                                End If

                                ' Desc is stored in the Description column through the
                                ' @Description placeholder. The property name and the column name
                                ' differ, so both must be kept as they are.
                                If itemLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", itemLineRet.Desc)
                                    sColList = sColList & ",Description"
                                    sValueList = sValueList & ",@Description"
                                End If

                                If itemLineRet.Quantity <> "" Then
                                    ' Invariant-culture parse. Example: Quantity "2.5" becomes
                                    ' 2.5.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sColList = sColList & ",Quantity"
                                    sValueList = sValueList & ",@Quantity"
                                End If

                                If itemLineRet.UnitOfMeasure <> "" Then
                                    ' The unit of measure is copied as text.
                                    .Parameters.AddWithValue("@UnitOfMeasure", itemLineRet.UnitOfMeasure)
                                    sColList = sColList & ",UnitOfMeasure"
                                    sValueList = sValueList & ",@UnitOfMeasure"
                                End If

                                If itemLineRet.Cost <> "" Then
                                    ' Example: Cost "3.25" becomes 3.25. Quantity, Cost and Amount
                                    ' are converted separately, and this method does not check
                                    ' that Amount equals Quantity times Cost.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineRet.Cost, Globalization.CultureInfo.InvariantCulture))
                                    sColList = sColList & ",Cost"
                                    sValueList = sValueList & ",@Cost"
                                End If

                                If itemLineRet.Amount <> "" Then
                                    ' Example: Amount "6.50" becomes 6.5, whatever the quantity
                                    ' and cost were.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sColList = sColList & ",Amount"
                                    sValueList = sValueList & ",@Amount"
                                End If

                                If itemLineRet.CustomerRef_ListID <> "" Then
                                    ' The customer reference on an item line follows the same rule
                                    ' as on expense lines.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", itemLineRet.CustomerRef_ListID)
                                    sColList = sColList & ",CustomerRef_ListID"
                                    sValueList = sValueList & ",@CustomerRef_ListID"
                                End If

                                If itemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", itemLineRet.CustomerRef_FullName)
                                    sColList = sColList & ",CustomerRef_FullName"
                                    sValueList = sValueList & ",@CustomerRef_FullName"
                                End If

                                If itemLineRet.ClassRef_ListID <> "" Then
                                    ' The class reference halves are written independently.
                                    .Parameters.AddWithValue("@ClassRef_ListID", itemLineRet.ClassRef_ListID)
                                    sColList = sColList & ",ClassRef_ListID"
                                    sValueList = sValueList & ",@ClassRef_ListID"
                                End If

                                If itemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", itemLineRet.ClassRef_FullName)
                                    sColList = sColList & ",ClassRef_FullName"
                                    sValueList = sValueList & ",@ClassRef_FullName"
                                End If

                                If itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's sales tax code reference is separate from the
                                    ' header's.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineRet.SalesTaxCodeRef_ListID)
                                    sColList = sColList & ",SalesTaxCodeRef_ListID"
                                    sValueList = sValueList & ",@SalesTaxCodeRef_ListID"
                                End If

                                If itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineRet.SalesTaxCodeRef_FullName)
                                    sColList = sColList & ",SalesTaxCodeRef_FullName"
                                    sValueList = sValueList & ",@SalesTaxCodeRef_FullName"
                                End If

                                If itemLineRet.BillableStatus <> "" Then
                                    ' BillableStatus is stored as received text.
                                    .Parameters.AddWithValue("@BillableStatus", itemLineRet.BillableStatus)
                                    sColList = sColList & ",BillableStatus"
                                    sValueList = sValueList & ",@BillableStatus"
                                End If

                                If itemLineRet.LinkedTxnID <> "" Then
                                    ' The linked transaction ID is stored as text on the line
                                    ' itself. It is not looked up in linkedtxnret here.
                                    .Parameters.AddWithValue("@LinkedTxnID", itemLineRet.LinkedTxnID)
                                    sColList = sColList & ",LinkedTxnID"
                                    sValueList = sValueList & ",@LinkedTxnID"
                                End If

                                If itemLineRet.LinkedTxnLineID <> "" Then
                                    ' The linked line ID is kept as text, alongside LinkedTxnID.
                                    .Parameters.AddWithValue("@LinkedTxnLineID", itemLineRet.LinkedTxnLineID)
                                    sColList = sColList & ",LinkedTxnLineID"
                                    sValueList = sValueList & ",@LinkedTxnLineID"
                                End If

                                If itemLineRet.CustomField1 <> "" Then
                                    ' The item-line custom fields use the @CustomFieldN names on
                                    ' their own command.
                                    .Parameters.AddWithValue("@CustomField1", itemLineRet.CustomField1)
                                    sColList = sColList & ",CustomField1"
                                    sValueList = sValueList & ",@CustomField1"
                                End If

                                If itemLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itemLineRet.CustomField2)
                                    sColList = sColList & ",CustomField2"
                                    sValueList = sValueList & ",@CustomField2"
                                End If

                                If itemLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itemLineRet.CustomField3)
                                    sColList = sColList & ",CustomField3"
                                    sValueList = sValueList & ",@CustomField3"
                                End If

                                If itemLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itemLineRet.CustomField4)
                                    sColList = sColList & ",CustomField4"
                                    sValueList = sValueList & ",@CustomField4"
                                End If

                                If itemLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itemLineRet.CustomField5)
                                    sColList = sColList & ",CustomField5"
                                    sValueList = sValueList & ",@CustomField5"
                                End If

                                If itemLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itemLineRet.CustomField6)
                                    sColList = sColList & ",CustomField6"
                                    sValueList = sValueList & ",@CustomField6"
                                End If

                                If itemLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itemLineRet.CustomField7)
                                    sColList = sColList & ",CustomField7"
                                    sValueList = sValueList & ",@CustomField7"
                                End If

                                If itemLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itemLineRet.CustomField8)
                                    sColList = sColList & ",CustomField8"
                                    sValueList = sValueList & ",@CustomField8"
                                End If

                                If itemLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itemLineRet.CustomField9)
                                    sColList = sColList & ",CustomField9"
                                    sValueList = sValueList & ",@CustomField9"
                                End If

                                If itemLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itemLineRet.CustomField10)
                                    sColList = sColList & ",CustomField10"
                                    sValueList = sValueList & ",@CustomField10"
                                End If

                                If itemLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itemLineRet.CustomField11)
                                    sColList = sColList & ",CustomField11"
                                    sValueList = sValueList & ",@CustomField11"
                                End If

                                If itemLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itemLineRet.CustomField12)
                                    sColList = sColList & ",CustomField12"
                                    sValueList = sValueList & ",@CustomField12"
                                End If

                                If itemLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itemLineRet.CustomField13)
                                    sColList = sColList & ",CustomField13"
                                    sValueList = sValueList & ",@CustomField13"
                                End If

                                If itemLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itemLineRet.CustomField14)
                                    sColList = sColList & ",CustomField14"
                                    sValueList = sValueList & ",@CustomField14"
                                End If

                                If itemLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itemLineRet.CustomField15)
                                    sColList = sColList & ",CustomField15"
                                    sValueList = sValueList & ",@CustomField15"
                                End If

                                If itemLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the line object as given.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemLineRet.PARENT_IDKEY)
                                    sColList = sColList & ",PARENT_IDKEY"
                                    sValueList = sValueList & ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written only when non-empty, like the other
                                ' text fields.
                                If itemLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineRet.GroupPARENT_IDKEY)
                                    sColList = sColList & ",GroupPARENT_IDKEY"
                                    sValueList = sValueList & ",@GroupPARENT_IDKEY"
                                End If

                                ' -1 marks an absent sequence number; any other value, including
                                ' 0, is sent as text.
                                If itemLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", itemLineRet.SeqNum.ToString)
                                    sColList = sColList & ",SeqNum"
                                    sValueList = sValueList & ",@SeqNum"
                                End If

                                ' Example: a line with TxnLineID, ItemRef_ListID and Quantity "3"
                                ' builds "INSERT INTO itemlineret (
                                ' TxnLineID,ItemRef_ListID,Quantity ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Quantity )".
                                sSubSQLString = sSubSQLString & sColList & " ) VALUES ( " & sValueList & " )"

                                ' Runs inside this receipt's transaction on the shared connection.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSubSQLString
                            End With

                            ' A throw here ends the line loop for this receipt and goes to the
                            ' rollback.
                            commandMySQL.ExecuteNonQuery()

                            ' Released after each successful line.
                            commandMySQL.Dispose()

                        Next
                        ' Commits this receipt's item-line delete and inserts together.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        ' Undoes the delete and the lines already inserted for this receipt.
                        RollbackMySQLTxn()
                        ' The parent receipt's TxnID is logged with the failing line's SQL.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & itemReceip.TxnID & ". " & sSubSQLString & " " & ex.Message, gMyName, False)
                        ' Recorded, and the loop moves on to the next receipt.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Outside any Try, so a failure here leaves the method, as with the other
                    ' child deletes.
                    DeleteChildRecordFromDB("itemlineret", itemReceip.TxnID)
                End If
            Next                                                                             'For Each item in ItemReceipt

            ' Groups are handled last among the child tables, after the receipt-level item lines.
            For Each itemReceip As ItemReceipt In _itemReceipList
                ' Groups follow the same delete-then-insert rule as the other child tables. An
                ' empty group list only deletes the stored itemgrouplineret rows.
                If itemReceip.itemGroupLineRetList.Count > 0 Then
                    ' A single Try covers the group rows and their nested lines, so all of them
                    ' belong to one transaction per receipt.
                    Try
                        ' Checked once per receipt that has groups. Cancellation is not seen
                        ' between groups or nested lines.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Keyed by the receipt's TxnID. The nested lines of each group are cleared
                        ' one group at a time further down.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' Group rows are deleted by the receipt's TxnID inside the transaction,
                        ' before any group is rewritten.
                        DeleteChildRecordFromDB("itemgrouplineret", itemReceip.TxnID)
                        ' Raised once per receipt with groups.
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                        Dim count As Long = 0
                        ' Counts group lines only. Nested lines are not included in this total.
                        Dim countAll As Long = itemReceip.itemGroupLineRetList.Count
                        ' Groups are written in list order, each followed by its nested lines.
                        For Each itemGroupLineRet As ItemGroupLineRet In itemReceip.itemGroupLineRetList
                            count = count + 1
                            ' Advances once per group, before that group's row is written.
                            RaiseEvent RecordEvent(count, countAll)

                            ' Reset for each group row.
                            sColList = ""
                            sValueList = ""

                            ' Reset for each group, so the logged SQL is the group row's until
                            ' nested lines start.
                            sSubSQLString = "INSERT INTO itemgrouplineret ( "

                            ' A new command per group row.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                ' Leaves only this group's parameters on the command.
                                .Parameters.Clear()

                                ' TxnLineID is the only column here written without a leading
                                ' comma. It is also the key later used to clear and rewrite this
                                ' group's nested lines.
                                If itemGroupLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", itemGroupLineRet.TxnLineID)
                                    sColList = sColList & "TxnLineID"
                                    sValueList = sValueList & "@TxnLineID"
                                End If

                                If itemGroupLineRet.ItemRef_ListID <> "" Then
                                    ' The item reference of the group line, with each half
                                    ' optional.
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemGroupLineRet.ItemRef_ListID)
                                    sColList = sColList & ",ItemRef_ListID"
                                    sValueList = sValueList & ",@ItemRef_ListID"
                                End If

                                If itemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemGroupLineRet.ItemRef_FullName)
                                    sColList = sColList & ",ItemRef_FullName"
                                    sValueList = sValueList & ",@ItemRef_FullName"
                                End If

                                If itemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    ' The group reference halves are written independently, like
                                    ' the item reference.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", itemGroupLineRet.ItemGroupRef_ListID)
                                    sColList = sColList & ",ItemGroupRef_ListID"
                                    sValueList = sValueList & ",@ItemGroupRef_ListID"
                                End If

                                If itemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", itemGroupLineRet.ItemGroupRef_FullName)
                                    sColList = sColList & ",ItemGroupRef_FullName"
                                    sValueList = sValueList & ",@ItemGroupRef_FullName"
                                End If

                                ' Desc maps to the Description column, as for item lines.
                                If itemGroupLineRet.Desc <> "" Then
                                    ' The group's description is bound as @Description, matching
                                    ' the column name rather than the property name.
                                    .Parameters.AddWithValue("@Description", itemGroupLineRet.Desc)
                                    sColList = sColList & ",Description"
                                    sValueList = sValueList & ",@Description"
                                End If

                                If itemGroupLineRet.Quantity <> "" Then
                                    ' Invariant-culture parse. Example: Quantity "1" becomes 1.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemGroupLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sColList = sColList & ",Quantity"
                                    sValueList = sValueList & ",@Quantity"
                                End If

                                If itemGroupLineRet.UnitOfMeasure <> "" Then
                                    ' Copied as text, like the item line's unit of measure.
                                    .Parameters.AddWithValue("@UnitOfMeasure", itemGroupLineRet.UnitOfMeasure)
                                    sColList = sColList & ",UnitOfMeasure"
                                    sValueList = sValueList & ",@UnitOfMeasure"
                                End If

                                ' TotalAmount is parsed with the invariant culture, like the other
                                ' decimal fields; unreadable text ends this receipt's group pass.
                                If itemGroupLineRet.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemGroupLineRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    sColList = sColList & ",TotalAmount"
                                    sValueList = sValueList & ",@TotalAmount"
                                End If

                                If itemGroupLineRet.CustomField1 <> "" Then
                                    ' The group custom fields use the same parameter names on
                                    ' their own command.
                                    .Parameters.AddWithValue("@CustomField1", itemGroupLineRet.CustomField1)
                                    sColList = sColList & ",CustomField1"
                                    sValueList = sValueList & ",@CustomField1"
                                End If

                                If itemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itemGroupLineRet.CustomField2)
                                    sColList = sColList & ",CustomField2"
                                    sValueList = sValueList & ",@CustomField2"
                                End If

                                If itemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itemGroupLineRet.CustomField3)
                                    sColList = sColList & ",CustomField3"
                                    sValueList = sValueList & ",@CustomField3"
                                End If

                                If itemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itemGroupLineRet.CustomField4)
                                    sColList = sColList & ",CustomField4"
                                    sValueList = sValueList & ",@CustomField4"
                                End If

                                If itemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itemGroupLineRet.CustomField5)
                                    sColList = sColList & ",CustomField5"
                                    sValueList = sValueList & ",@CustomField5"
                                End If

                                If itemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itemGroupLineRet.CustomField6)
                                    sColList = sColList & ",CustomField6"
                                    sValueList = sValueList & ",@CustomField6"
                                End If

                                If itemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itemGroupLineRet.CustomField7)
                                    sColList = sColList & ",CustomField7"
                                    sValueList = sValueList & ",@CustomField7"
                                End If

                                If itemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itemGroupLineRet.CustomField8)
                                    sColList = sColList & ",CustomField8"
                                    sValueList = sValueList & ",@CustomField8"
                                End If

                                If itemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itemGroupLineRet.CustomField9)
                                    sColList = sColList & ",CustomField9"
                                    sValueList = sValueList & ",@CustomField9"
                                End If

                                If itemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itemGroupLineRet.CustomField10)
                                    sColList = sColList & ",CustomField10"
                                    sValueList = sValueList & ",@CustomField10"
                                End If

                                If itemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itemGroupLineRet.CustomField11)
                                    sColList = sColList & ",CustomField11"
                                    sValueList = sValueList & ",@CustomField11"
                                End If

                                If itemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itemGroupLineRet.CustomField12)
                                    sColList = sColList & ",CustomField12"
                                    sValueList = sValueList & ",@CustomField12"
                                End If

                                If itemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itemGroupLineRet.CustomField13)
                                    sColList = sColList & ",CustomField13"
                                    sValueList = sValueList & ",@CustomField13"
                                End If

                                If itemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itemGroupLineRet.CustomField14)
                                    sColList = sColList & ",CustomField14"
                                    sValueList = sValueList & ",@CustomField14"
                                End If

                                If itemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itemGroupLineRet.CustomField15)
                                    sColList = sColList & ",CustomField15"
                                    sValueList = sValueList & ",@CustomField15"
                                End If

                                ' PARENT_IDKEY is taken from the group line object as given.
                                If itemGroupLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemGroupLineRet.PARENT_IDKEY)
                                    sColList = sColList & ",PARENT_IDKEY"
                                    sValueList = sValueList & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks an absent sequence number; any other value, including
                                ' 0, is sent as text.
                                If itemGroupLineRet.SeqNum <> -1 Then
                                    ' Example: SeqNum 0 is written as "0", and only -1 leaves the
                                    ' column out.
                                    .Parameters.AddWithValue("@SeqNum", itemGroupLineRet.SeqNum.ToString)
                                    sColList = sColList & ",SeqNum"
                                    sValueList = sValueList & ",@SeqNum"
                                End If

                                ' Example: a group with TxnLineID, ItemGroupRef_ListID and
                                ' TotalAmount "30" builds "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount )".
                                sSubSQLString = sSubSQLString & sColList & " ) VALUES ( " & sValueList & " )"

                                ' Runs inside this receipt's transaction, on the shared
                                ' connection.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSubSQLString
                            End With

                            ' The group row is inserted before its nested lines. If the group
                            ' insert throws, none of its nested lines are written.
                            commandMySQL.ExecuteNonQuery()
                            ' The group command is disposed before its nested lines are written,
                            ' and commandMySQL is then reassigned for each nested line.
                            commandMySQL.Dispose()

                            ' Nested lines are deleted by the group line's TxnLineID, not by the
                            ' receipt's TxnID, and are then rewritten. This delete runs even when
                            ' the group has no nested lines, so an empty list clears whatever was
                            ' stored under that key.
                            DeleteChildRecordFromDB("itemlineret", itemGroupLineRet.TxnLineID)
                            ' Nested lines do not raise RecordEvent, so progress advances only
                            ' once per group line.
                            For Each itemLineRet As ItemLineRet In itemGroupLineRet.itemLineRetList
                                ' Reset for each nested line, so nothing from the group row's
                                ' columns carries over.
                                sColList = ""
                                sValueList = ""

                                ' This column list matches the one for receipt-level item lines.
                                ' The two blocks must stay in step so nested and top-level lines
                                ' land in itemlineret with the same columns.
                                sSubSQLString = "INSERT INTO itemlineret ( "

                                ' A new command per nested line.
                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    ' Leaves only the nested line's parameters on the command.
                                    .Parameters.Clear()

                                    If itemLineRet.TxnLineID <> "" Then
                                        ' The nested line's own TxnLineID, which differs from the
                                        ' group's TxnLineID used for the delete above.
                                        .Parameters.AddWithValue("@TxnLineID", itemLineRet.TxnLineID)
                                        sColList = sColList & "TxnLineID"
                                        sValueList = sValueList & "@TxnLineID"
                                    End If

                                    If itemLineRet.ItemRef_ListID <> "" Then
                                        ' The item reference on a nested line follows the same
                                        ' rule as on a receipt-level line.
                                        .Parameters.AddWithValue("@ItemRef_ListID", itemLineRet.ItemRef_ListID)
                                        sColList = sColList & ",ItemRef_ListID"
                                        sValueList = sValueList & ",@ItemRef_ListID"
                                    End If

                                    If itemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itemLineRet.ItemRef_FullName)
                                        sColList = sColList & ",ItemRef_FullName"
                                        sValueList = sValueList & ",@ItemRef_FullName"
                                    End If

                                    If itemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineRet.SalesRepRef_ListID)
                                        sColList = sColList & ",SalesRepRef_ListID"
                                        sValueList = sValueList & ",@SalesRepRef_ListID"
                                    End If

                                    If itemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineRet.SalesRepRef_FullName)
                                        sColList = sColList & ",SalesRepRef_FullName"
                                        sValueList = sValueList & ",@SalesRepRef_FullName"
                                    End If

                                    If itemLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineRet.InvSiteRef_ListID)
                                        sColList = sColList & ",InvSiteRef_ListID"
                                        sValueList = sValueList & ",@InvSiteRef_ListID"
                                    End If

                                    If itemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineRet.InvSiteRef_FullName)
                                        sColList = sColList & ",InvSiteRef_FullName"
                                        sValueList = sValueList & ",@InvSiteRef_FullName"
                                    End If

                                    If itemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineRet.InvSiteLocRef_ListID)
                                        sColList = sColList & ",InvSiteLocRef_ListID"
                                        sValueList = sValueList & ",@InvSiteLocRef_ListID"
                                    End If

                                    If itemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineRet.InvSiteLocRef_FullName)
                                        sColList = sColList & ",InvSiteLocRef_FullName"
                                        sValueList = sValueList & ",@InvSiteLocRef_FullName"
                                    End If

                                    If itemLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", itemLineRet.SerialNumber)
                                        sColList = sColList & ",SerialNumber"
                                        sValueList = sValueList & ",@SerialNumber"
                                    End If

                                    If itemLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", itemLineRet.LotNumber)
                                        sColList = sColList & ",LotNumber"
                                        sValueList = sValueList & ",@LotNumber"
                                    End If

                                    If itemLineRet.Desc <> "" Then
                                        ' Desc is stored through @Description, as for
                                        ' receipt-level lines.
                                        .Parameters.AddWithValue("@Description", itemLineRet.Desc)
                                        sColList = sColList & ",Description"
                                        sValueList = sValueList & ",@Description"
                                    End If

                                    If itemLineRet.Quantity <> "" Then
                                        ' Invariant-culture parse, as for receipt-level lines.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        sColList = sColList & ",Quantity"
                                        sValueList = sValueList & ",@Quantity"
                                    End If

                                    If itemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itemLineRet.UnitOfMeasure)
                                        sColList = sColList & ",UnitOfMeasure"
                                        sValueList = sValueList & ",@UnitOfMeasure"
                                    End If

                                    If itemLineRet.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineRet.Cost, Globalization.CultureInfo.InvariantCulture))
                                        sColList = sColList & ",Cost"
                                        sValueList = sValueList & ",@Cost"
                                    End If

                                    If itemLineRet.Amount <> "" Then
                                        ' The amount is converted separately from quantity and
                                        ' cost, as above.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        sColList = sColList & ",Amount"
                                        sValueList = sValueList & ",@Amount"
                                    End If

                                    If itemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", itemLineRet.CustomerRef_ListID)
                                        sColList = sColList & ",CustomerRef_ListID"
                                        sValueList = sValueList & ",@CustomerRef_ListID"
                                    End If

                                    If itemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", itemLineRet.CustomerRef_FullName)
                                        sColList = sColList & ",CustomerRef_FullName"
                                        sValueList = sValueList & ",@CustomerRef_FullName"
                                    End If

                                    If itemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", itemLineRet.ClassRef_ListID)
                                        sColList = sColList & ",ClassRef_ListID"
                                        sValueList = sValueList & ",@ClassRef_ListID"
                                    End If

                                    If itemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", itemLineRet.ClassRef_FullName)
                                        sColList = sColList & ",ClassRef_FullName"
                                        sValueList = sValueList & ",@ClassRef_FullName"
                                    End If

                                    If itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineRet.SalesTaxCodeRef_ListID)
                                        sColList = sColList & ",SalesTaxCodeRef_ListID"
                                        sValueList = sValueList & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineRet.SalesTaxCodeRef_FullName)
                                        sColList = sColList & ",SalesTaxCodeRef_FullName"
                                        sValueList = sValueList & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If itemLineRet.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", itemLineRet.BillableStatus)
                                        sColList = sColList & ",BillableStatus"
                                        sValueList = sValueList & ",@BillableStatus"
                                    End If

                                    If itemLineRet.LinkedTxnID <> "" Then
                                        ' The linked IDs on nested lines are kept as text, like
                                        ' those on receipt-level lines.
                                        .Parameters.AddWithValue("@LinkedTxnID", itemLineRet.LinkedTxnID)
                                        sColList = sColList & ",LinkedTxnID"
                                        sValueList = sValueList & ",@LinkedTxnID"
                                    End If

                                    If itemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", itemLineRet.LinkedTxnLineID)
                                        sColList = sColList & ",LinkedTxnLineID"
                                        sValueList = sValueList & ",@LinkedTxnLineID"
                                    End If

                                    If itemLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", itemLineRet.CustomField1)
                                        sColList = sColList & ",CustomField1"
                                        sValueList = sValueList & ",@CustomField1"
                                    End If

                                    If itemLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", itemLineRet.CustomField2)
                                        sColList = sColList & ",CustomField2"
                                        sValueList = sValueList & ",@CustomField2"
                                    End If

                                    If itemLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", itemLineRet.CustomField3)
                                        sColList = sColList & ",CustomField3"
                                        sValueList = sValueList & ",@CustomField3"
                                    End If

                                    If itemLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", itemLineRet.CustomField4)
                                        sColList = sColList & ",CustomField4"
                                        sValueList = sValueList & ",@CustomField4"
                                    End If

                                    If itemLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", itemLineRet.CustomField5)
                                        sColList = sColList & ",CustomField5"
                                        sValueList = sValueList & ",@CustomField5"
                                    End If

                                    If itemLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", itemLineRet.CustomField6)
                                        sColList = sColList & ",CustomField6"
                                        sValueList = sValueList & ",@CustomField6"
                                    End If

                                    If itemLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", itemLineRet.CustomField7)
                                        sColList = sColList & ",CustomField7"
                                        sValueList = sValueList & ",@CustomField7"
                                    End If

                                    If itemLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", itemLineRet.CustomField8)
                                        sColList = sColList & ",CustomField8"
                                        sValueList = sValueList & ",@CustomField8"
                                    End If

                                    If itemLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", itemLineRet.CustomField9)
                                        sColList = sColList & ",CustomField9"
                                        sValueList = sValueList & ",@CustomField9"
                                    End If

                                    If itemLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", itemLineRet.CustomField10)
                                        sColList = sColList & ",CustomField10"
                                        sValueList = sValueList & ",@CustomField10"
                                    End If

                                    If itemLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", itemLineRet.CustomField11)
                                        sColList = sColList & ",CustomField11"
                                        sValueList = sValueList & ",@CustomField11"
                                    End If

                                    If itemLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", itemLineRet.CustomField12)
                                        sColList = sColList & ",CustomField12"
                                        sValueList = sValueList & ",@CustomField12"
                                    End If

                                    If itemLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", itemLineRet.CustomField13)
                                        sColList = sColList & ",CustomField13"
                                        sValueList = sValueList & ",@CustomField13"
                                    End If

                                    If itemLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", itemLineRet.CustomField14)
                                        sColList = sColList & ",CustomField14"
                                        sValueList = sValueList & ",@CustomField14"
                                    End If

                                    If itemLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", itemLineRet.CustomField15)
                                        sColList = sColList & ",CustomField15"
                                        sValueList = sValueList & ",@CustomField15"
                                    End If

                                    If itemLineRet.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY comes from the nested line object as given.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", itemLineRet.PARENT_IDKEY)
                                        sColList = sColList & ",PARENT_IDKEY"
                                        sValueList = sValueList & ",@PARENT_IDKEY"
                                    End If

                                    If itemLineRet.GroupPARENT_IDKEY <> "" Then
                                        ' GroupPARENT_IDKEY is taken from the nested line itself
                                        ' and is not filled from the group's TxnLineID here.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineRet.GroupPARENT_IDKEY)
                                        sColList = sColList & ",GroupPARENT_IDKEY"
                                        sValueList = sValueList & ",@GroupPARENT_IDKEY"
                                    End If

                                    If itemLineRet.SeqNum <> -1 Then
                                        ' -1 leaves SeqNum out; 0 and every other value are sent
                                        ' as text.
                                        .Parameters.AddWithValue("@SeqNum", itemLineRet.SeqNum.ToString)
                                        sColList = sColList & ",SeqNum"
                                        sValueList = sValueList & ",@SeqNum"
                                    End If

                                    ' The nested insert has the same shape as the receipt-level
                                    ' item line insert, targeting itemlineret.
                                    sSubSQLString = sSubSQLString & sColList & " ) VALUES ( " & sValueList & " )"

                                    ' Runs inside the same transaction as the group rows.
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sSubSQLString
                                End With

                                ' A failing nested line ends the whole group pass for this
                                ' receipt, including any group lines after it.
                                commandMySQL.ExecuteNonQuery()
                                ' Released after each successful nested line.
                                commandMySQL.Dispose()

                            Next

                        Next
                        ' Commits the group delete, every group row, and every nested delete and
                        ' insert of this receipt together.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        ' Undoes this receipt's group rows and nested lines, including the nested
                        ' deletes done so far.
                        RollbackMySQLTxn()
                        ' The logged SQL may belong to a group line or to one of its nested lines,
                        ' whichever statement was being built when the failure happened.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & itemReceip.TxnID & ". " & sSubSQLString & " " & ex.Message, gMyName, False)
                        ' Recorded under TableNameQB, and the loop continues with the next
                        ' receipt's groups.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Outside any Try, like the other child deletes, so a failure here leaves the
                    ' method.
                    DeleteChildRecordFromDB("itemgrouplineret", itemReceip.TxnID)
                End If
            Next
        End If                                                                              ' for line item stuff for ItemReceipt.

        ' The items pass runs whether or not gSupportSubTablesPopulate is set. It skips a
        ' receipt whose header write above failed.
        For Each itemReceip As ItemReceipt In _itemReceipList
            ' Example: a receipt whose header failed on TxnNumber "12a" is skipped here, so it
            ' gets no items entry.
            If failedReceipts.Contains(itemReceip) Then Continue For
            ' No transaction is started here: the delete and the insert are separate statements.
            Try
                ' Raised once per receipt that reaches the items pass.
                RaiseEvent StatusEvent("Sending to database: Item")

                ' Here the status event is raised before the cancel check, so a cancelled run
                ' still reports "Sending to database: Item" once.
                If gCancel = True Then
                    ' Cancellation is checked once per receipt in this pass.
                    RaiseEvent CancelEvent()
                    ' Exit Sub here leaves the earlier receipts with items entries and the later
                    ' ones without.
                    Exit Sub
                End If

                ' The existing items entry for this TxnID is removed first, so re-running a
                ' receipt leaves a single entry.
                Call DeleteListRecordFromDB("items", itemReceip.TxnID, False)

                ' Reset per receipt.
                sColList = ""
                sValueList = ""

                ' Reset per receipt, so the Catch logs only this receipt's items insert.
                sSubSQLString = "INSERT INTO items ( "

                ' A new command per receipt.
                commandMySQL = New MySqlCommand
                With commandMySQL
                    ' Leaves only this receipt's parameters.
                    .Parameters.Clear()

                    ' The receipt's TxnID is stored in the ListID column. items is a shared table,
                    ' and TableName records which table each entry belongs to.
                    If itemReceip.TxnID <> "" Then
                        ' The @ListID parameter carries the receipt's TxnID.
                        .Parameters.AddWithValue("@ListID", itemReceip.TxnID)
                        sColList = sColList & "ListID"
                        sValueList = sValueList & "@ListID"
                    End If

                    ' TableName is always written, from TableNameDB, and carries a leading comma,
                    ' so ListID is the only column without one. Example: with TxnID set and no
                    ' ExternalGUID, the text becomes "INSERT INTO items ( ListID,TableName )
                    ' VALUES ( @ListID,@TableName )".
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sColList = sColList & ",TableName"
                    sValueList = sValueList & ",@TableName"

                    If itemReceip.ExternalGUID <> "" Then
                        ' ExternalGUID is added only when non-empty, as in the header.
                        .Parameters.AddWithValue("@ExternalGUID", itemReceip.ExternalGUID)
                        sColList = sColList & ",ExternalGUID"
                        sValueList = sValueList & ",@ExternalGUID"
                    End If

                    ' The three possible columns are ListID, TableName and ExternalGUID, joined
                    ' once all three have been checked.
                    sSubSQLString = sSubSQLString & sColList & " ) VALUES ( " & sValueList & " )"

                    ' Runs on the shared connection, outside any transaction.
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = sSubSQLString
                End With

                ' A failure here leaves this receipt without an items entry, because the delete
                ' above has already run. The header and child rows written earlier are not undone.
                commandMySQL.ExecuteNonQuery()

                ' Released after a successful insert. On a throw, the Catch below does not dispose
                ' it.
                commandMySQL.Dispose()

            Catch ex As Exception
                ' Logged with the receipt's TxnID. The loop then continues with the next receipt's
                ' items entry.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & itemReceip.TxnID & ". " & sSubSQLString & " " & ex.Message, gMyName, False)
                ' Recorded, and the loop continues with the next receipt's items entry.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next

    End Sub

End Class
