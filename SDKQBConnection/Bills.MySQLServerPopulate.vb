Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports System.Linq
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKQBConnection.GlobalVariable
Imports Enumerations.Global_AuditTrail.Enumerations
Partial Public Class Bills
    ''' <summary>
    ''' Writes each bill's header row to the bill table, updating it when its TxnID is found and
    ''' inserting it otherwise. When gSupportSubTablesPopulate is set, it then makes separate passes
    ''' over the whole list for linked transactions, expense lines, item lines and item group lines.
    ''' In each pass, a bill's old child rows are deleted and rewritten. All commands use the shared
    ''' oConnMySQL, which this method neither opens nor closes. An empty list writes nothing.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _billList As List(Of Bill))
        ' sqlString is shared by every statement in this method so that each Catch can log the
        ' text of the statement being built or run when the error occurred.
        Dim sqlString As String = ""
        Dim sqlStringI As String = ""
        ' sqlStringC collects the column names of an INSERT and sqlValuesC the matching
        ' @placeholders. Both are reused by the bill insert and by every child insert in the later
        ' passes, so each statement has to start from cleared builders.
        Dim sqlStringC As String = ""
        Dim sqlValuesC As String = ""
        ' iCnt holds the result of the existence lookup. It is declared outside the loop, so it
        ' carries from one bill to the next whenever the lookup is skipped. For example, if bill
        ' one is found with a count of 1 and the lookup is then skipped for bill two, bill two
        ' also takes the update branch, whether or not it is stored.
        Dim iCnt As Object = 0
        ' Each bill has its own Try, so one bad bill never stops the rest of the header rows from
        ' being written.
        For Each oBill As Bill In _billList
            Try
                ' The status text is raised once per bill before the cancel check, so it appears
                ' even for a bill that is then cancelled.
                RaiseEvent StatusEvent("Sending to database: Bill")
                ' gRecordSent and gtotalRecord are shared counters, not reset here. The counter
                ' moves before the cancel check, so a bill that is cancelled still counts as sent.
                gRecordSent = gRecordSent + 1
                ' RecordEvent receives the running sent count and gtotalRecord as the total. Both
                ' are shared, so progress is relative to whatever batch set them. If gRecordSent
                ' already stood at 10 when this method started, the third bill here reports 13.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Return leaves the whole method, so no child table is written for any bill in the
                ' list, including bills whose own row was already saved earlier in this loop.
                If gCancel Then
                    ' CancelEvent is raised once, at the bill where gCancel is first seen. Bills
                    ' before it already have their header rows written; that bill and every later
                    ' one are not touched.
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' Or evaluates both operands. The existence lookup runs when user data fields are
                ' supported, when gAppendData is empty or when a refresh is writing, and only then
                ' is iCnt refreshed for this bill.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The lookup counts matching rows instead of fetching one. A count of 1 or
                    ' more sends the bill down the update path, and because the update filters by
                    ' TxnID alone, every stored row with that TxnID is updated if there is more
                    ' than one.
                    sqlString = "SELECT COUNT(*) FROM bill WHERE TxnID = @TxnID"
                    ' The lookup runs on the shared connection. An exception here, such as one
                    ' from a connection that is not open, goes to this bill's Catch and skips the
                    ' bill.
                    commandMySQL = New MySqlCommand(sqlString, oConnMySQL)
                    ' The TxnID parameter is bound even when TxnID is empty, so the count is then
                    ' taken for an empty key.
                    commandMySQL.Parameters.AddWithValue("@TxnID", oBill.TxnID)
                    ' COUNT(*) always yields exactly one row, so ExecuteScalar returns a boxed
                    ' count rather than Nothing. Zero means no stored row has this TxnID.
                    iCnt = commandMySQL.ExecuteScalar()
                    ' commandMySQL is a shared field, so the lookup command is disposed here
                    ' before the field is pointed at the update or insert command below.
                    commandMySQL.Dispose()
                End If

                ' iCnt is an Object because ExecuteScalar returns one, so this comparison is
                ' late-bound. When the lookup above is skipped, iCnt keeps whatever it already
                ' holds, which is 0 before the first bill. Any count above zero takes the update
                ' branch.
                If iCnt > 0 Then
                    ' do update
                    sqlString = "UPDATE bill Set "
                    ' The update command starts with no text and no connection. Both are assigned
                    ' at the end of the With block, once the SET list is complete.
                    commandMySQL = New MySqlCommand
                    With commandMySQL

                        ' Parameters are added only alongside their SET fragment, so each @name
                        ' that appears in the text has exactly one matching parameter.
                        .Parameters.Clear()

                        ' Every field is treated the same way: an empty string means the field is
                        ' left out of the statement entirely. A field that is Nothing also counts
                        ' as empty, because VB string comparison treats Nothing as "", so Nothing
                        ' never reaches the conversions. On update, a value blanked at the source
                        ' therefore leaves the stored column unchanged.
                        If oBill.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the thread's current culture, so the
                            ' source text must match that culture's date format. Text it cannot
                            ' read throws FormatException, and the whole bill is skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oBill.TimeCreated))
                            ' This is the only SET fragment without a leading comma; every later
                            ' one starts with ",". The SET list is only well formed when
                            ' TimeCreated is non-empty and stays first.
                            sqlString = sqlString & "TimeCreated =@TimeCreated"
                        End If
                        ' TimeModified goes through the same culture-dependent date parse as
                        ' TimeCreated. If it fails, TimeCreated is already bound, and the Catch
                        ' logs the partial UPDATE text built up to that point.
                        If oBill.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oBill.TimeModified))
                            sqlString = sqlString & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is bound as the source text with no conversion, so the
                        ' column receives it exactly as read.
                        If oBill.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oBill.EditSequence)
                            sqlString = sqlString & ",EditSequence=@EditSequence"
                        End If
                        If oBill.TxnNumber <> "" Then
                            ' TxnNumber must be a whole number within Int32 range: "1042" binds as
                            ' 1042, while "1042.0" throws and skips the bill.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(oBill.TxnNumber))
                            ' The fragment is appended only after Int32.Parse succeeds. When the
                            ' parse throws, the logged statement stops just before TxnNumber,
                            ' which shows which field failed.
                            sqlString = sqlString & ",TxnNumber=@TxnNumber"
                        End If
                        ' The vendor reference is stored as two independent columns, each tested
                        ' on its own. A bill with only VendorRef_FullName filled updates the name
                        ' and leaves the stored ListID as it was.
                        If oBill.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", oBill.VendorRef_ListID)
                            sqlString = sqlString & ",VendorRef_ListID=@VendorRef_ListID"
                        End If
                        If oBill.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", oBill.VendorRef_FullName)
                            sqlString = sqlString & ",VendorRef_FullName=@VendorRef_FullName"
                        End If
                        If oBill.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", oBill.VendorAddress_Addr1)
                            sqlString = sqlString & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        End If
                        If oBill.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", oBill.VendorAddress_Addr2)
                            sqlString = sqlString & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        End If
                        If oBill.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", oBill.VendorAddress_Addr3)
                            sqlString = sqlString & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        End If
                        If oBill.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", oBill.VendorAddress_Addr4)
                            sqlString = sqlString & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        End If
                        If oBill.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", oBill.VendorAddress_Addr5)
                            sqlString = sqlString & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        End If
                        If oBill.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", oBill.VendorAddress_City)
                            sqlString = sqlString & ",VendorAddress_City=@VendorAddress_City"
                        End If
                        If oBill.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", oBill.VendorAddress_State)
                            sqlString = sqlString & ",VendorAddress_State=@VendorAddress_State"
                        End If
                        If oBill.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", oBill.VendorAddress_PostalCode)
                            sqlString = sqlString & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        End If
                        If oBill.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", oBill.VendorAddress_Country)
                            sqlString = sqlString & ",VendorAddress_Country=@VendorAddress_Country"
                        End If
                        If oBill.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", oBill.VendorAddress_Note)
                            sqlString = sqlString & ",VendorAddress_Note=@VendorAddress_Note"
                        End If
                        ' The AP account ListID and FullName are bound as plain text, like the
                        ' vendor pair. This method does no lookup of its own on either value.
                        If oBill.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", oBill.APAccountRef_ListID)
                            sqlString = sqlString & ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If
                        If oBill.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", oBill.APAccountRef_FullName)
                            sqlString = sqlString & ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If
                        ' TxnDate and DueDate use Convert.ToDateTime like the timestamps. A
                        ' date-only text binds as a DateTime whose time part is midnight.
                        If oBill.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oBill.TxnDate))
                            sqlString = sqlString & ",TxnDate=@TxnDate"
                        End If
                        ' DueDate is converted independently of TxnDate, and nothing here checks
                        ' that it falls on or after TxnDate.
                        If oBill.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oBill.DueDate))
                            sqlString = sqlString & ",DueDate=@DueDate"
                        End If
                        If oBill.AmountDue <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so the decimal
                            ' separator in the source text is always ".". A value such as "abc"
                            ' throws FormatException and the bill is skipped.
                            .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(oBill.AmountDue, Globalization.CultureInfo.InvariantCulture))
                            sqlString = sqlString & ",AmountDue=@AmountDue"
                        End If
                        ' CurrencyRef_ListID and CurrencyRef_FullName are written separately. The
                        ' amounts and the rate are stored as given, and this method does no
                        ' conversion between currencies.
                        If oBill.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oBill.CurrencyRef_ListID)
                            sqlString = sqlString & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If oBill.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oBill.CurrencyRef_FullName)
                            sqlString = sqlString & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is parsed like the amounts, so a rate written with a comma,
                        ' such as "1,25", does not read as 1.25. Under the invariant culture the
                        ' comma is a group separator, so the value becomes 125.
                        If oBill.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oBill.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlString = sqlString & ",ExchangeRate=@ExchangeRate"
                        End If
                        If oBill.ClearExpenseLines <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' case and with surrounding spaces. "1", "0", "Y" or "yes" throw
                            ' FormatException and skip the bill. The same applies to
                            ' ClearItemLines, IsTaxIncluded and IsPaid.
                            .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(oBill.ClearExpenseLines))
                            sqlString = sqlString & ",ClearExpenseLines=@ClearExpenseLines"
                        End If
                        If oBill.ClearItemLines <> "" Then
                            .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(oBill.ClearItemLines))
                            sqlString = sqlString & ",ClearItemLines=@ClearItemLines"
                        End If
                        ' AmountDueInHomeCurrency is parsed on its own and is not derived from
                        ' AmountDue and ExchangeRate. With AmountDue "100.00" and ExchangeRate
                        ' "1.5", whatever text arrives in this field is stored, not 150.
                        If oBill.AmountDueInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(oBill.AmountDueInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlString = sqlString & ",AmountDueInHomeCurrency=@AmountDueInHomeCurrency"
                        End If
                        ' RefNumber is kept as text, unlike TxnNumber, so a value with letters or
                        ' leading zeros, such as "00123A", is stored unchanged.
                        If oBill.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oBill.RefNumber)
                            sqlString = sqlString & ",RefNumber=@RefNumber"
                        End If
                        If oBill.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oBill.TermsRef_ListID)
                            sqlString = sqlString & ",TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If oBill.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oBill.TermsRef_FullName)
                            sqlString = sqlString & ",TermsRef_FullName=@TermsRef_FullName"
                        End If
                        ' Memo text is sent as a parameter value, so a memo containing an
                        ' apostrophe or a semicolon needs no quoting in sqlString.
                        If oBill.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", oBill.Memo)
                            sqlString = sqlString & ",Memo=@Memo"
                        End If
                        If oBill.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oBill.IsTaxIncluded))
                            sqlString = sqlString & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If oBill.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oBill.SalesTaxCodeRef_ListID)
                            sqlString = sqlString & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If oBill.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oBill.SalesTaxCodeRef_FullName)
                            sqlString = sqlString & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If oBill.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(oBill.IsPaid))
                            sqlString = sqlString & ",IsPaid=@IsPaid"
                        End If
                        ' The empty test distinguishes empty from zero. OpenAmount "0.00" is
                        ' non-empty, so it is written as 0, while "" leaves the column out.
                        ' OpenAmount is not checked against AmountDue.
                        If oBill.OpenAmount <> "" Then
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(oBill.OpenAmount, Globalization.CultureInfo.InvariantCulture))
                            sqlString = sqlString & ",OpenAmount=@OpenAmount"
                        End If
                        ' ExternalGUID is bound as text without being parsed as a Guid, so
                        ' whatever format arrives is stored unchanged.
                        If oBill.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oBill.ExternalGUID)
                            sqlString = sqlString & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' as of version 20 
                        .Parameters.AddWithValue("@LSData", "")
                        ' Unlike every other column, LSData goes into the SET list on every update
                        ' and is overwritten with an empty string. The insert branch leaves it
                        ' out, so new rows get the column's default.
                        sqlString = sqlString & ",LSData=@LSData"
                        ' UserData is written only when non-empty. Unlike LSData just above, an
                        ' empty UserData leaves the stored value in place on update.
                        If oBill.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oBill.UserData)
                            sqlString = sqlString & ",UserData=@UserData"
                        End If


                        ' The WHERE clause is appended after every SET fragment, so new columns
                        ' must be added above this block. Example with TimeCreated, Memo and TxnID
                        ' set: "UPDATE bill Set TimeCreated
                        ' =@TimeCreated,Memo=@Memo,LSData=@LSData WHERE TxnID=@TxnID".
                        .Parameters.AddWithValue("@TxnID", If(oBill.TxnID, ""))
                        ' When oBill.TxnID is Nothing, the If operator just above turns it into
                        ' "". The WHERE then matches rows whose TxnID is the empty string, instead
                        ' of binding a null parameter.
                        sqlString = sqlString & " WHERE TxnID=@TxnID"
                        ' oConnMySQL must already be open when this method is called.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' When TimeCreated is empty, the first fragment added carries a leading
                        ' comma, so the text reads "UPDATE bill Set
                        ' ,TimeModified=@TimeModified...". This Replace turns "Set ," into "Set ".
                        ' With every optional field empty, LSData still gives "UPDATE bill Set
                        ' ,LSData=@LSData WHERE TxnID=@TxnID", which becomes "UPDATE bill Set
                        ' LSData=@LSData WHERE TxnID=@TxnID". The match is case-sensitive and
                        ' depends on "Set" being spelled exactly as in the opening text.
                        sqlString = sqlString.Replace("Set ,", "Set ")
                        ' CommandText is assigned only after the Replace, so the text sent to the
                        ' server is the corrected one, and sqlString, which the Catch logs,
                        ' matches it.
                        .CommandText = sqlString
                    End With

                    ' This counts statements run, not rows changed, so an update that matches no
                    ' row still adds one to gRowsUpdated. The counter moves only after
                    ' ExecuteNonQuery returns without error.
                    commandMySQL.ExecuteNonQuery()
                    gRowsUpdated += 1

                Else
                    ' do insert
                    sqlStringC = ""
                    ' Both builders are cleared before each insert; otherwise the previous
                    ' statement's columns would carry into this one. Each child loop below resets
                    ' them the same way for every row.
                    sqlValuesC = ""
                    ' The column list and the VALUES list are built in two strings and joined at
                    ' the end, because a column is only named once its value is known to be
                    ' non-empty.
                    sqlString = "INSERT INTO bill ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' TxnID is the only column added without a leading comma, so it stays
                        ' first; the comma left in front when TxnID is empty is trimmed when the
                        ' statement is built.
                        If oBill.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", oBill.TxnID)
                            sqlStringC = sqlStringC & "TxnID"
                            sqlValuesC = sqlValuesC & "@TxnID"
                        End If
                        If oBill.TimeCreated <> "" Then
                            ' The insert converts the same fields the same way as the update
                            ' branch. A value that fails in one branch fails in the other, so a
                            ' bad bill cannot get through by taking the other branch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oBill.TimeCreated))
                            sqlStringC = sqlStringC & ",TimeCreated"
                            sqlValuesC = sqlValuesC & ",@TimeCreated"
                        End If
                        If oBill.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oBill.TimeModified))
                            sqlStringC = sqlStringC & ",TimeModified"
                            sqlValuesC = sqlValuesC & ",@TimeModified"
                        End If
                        If oBill.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oBill.EditSequence)
                            sqlStringC = sqlStringC & ",EditSequence"
                            sqlValuesC = sqlValuesC & ",@EditSequence"
                        End If
                        ' Int32.Parse follows the current culture's integer rules, which allow
                        ' surrounding spaces and a leading sign. " 42" binds as 42 and "-1" as -1,
                        ' while "1,042" throws.
                        If oBill.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(oBill.TxnNumber))
                            sqlStringC = sqlStringC & ",TxnNumber"
                            sqlValuesC = sqlValuesC & ",@TxnNumber"
                        End If
                        If oBill.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", oBill.VendorRef_ListID)
                            sqlStringC = sqlStringC & ",VendorRef_ListID"
                            sqlValuesC = sqlValuesC & ",@VendorRef_ListID"
                        End If
                        If oBill.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", oBill.VendorRef_FullName)
                            sqlStringC = sqlStringC & ",VendorRef_FullName"
                            sqlValuesC = sqlValuesC & ",@VendorRef_FullName"
                        End If
                        If oBill.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", oBill.APAccountRef_ListID)
                            sqlStringC = sqlStringC & ",APAccountRef_ListID"
                            sqlValuesC = sqlValuesC & ",@APAccountRef_ListID"
                        End If
                        If oBill.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", oBill.APAccountRef_FullName)
                            sqlStringC = sqlStringC & ",APAccountRef_FullName"
                            sqlValuesC = sqlValuesC & ",@APAccountRef_FullName"
                        End If
                        If oBill.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oBill.TxnDate))
                            sqlStringC = sqlStringC & ",TxnDate"
                            sqlValuesC = sqlValuesC & ",@TxnDate"
                        End If
                        If oBill.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oBill.DueDate))
                            sqlStringC = sqlStringC & ",DueDate"
                            sqlValuesC = sqlValuesC & ",@DueDate"
                        End If
                        If oBill.AmountDue <> "" Then
                            .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(oBill.AmountDue, Globalization.CultureInfo.InvariantCulture))
                            sqlStringC = sqlStringC & ",AmountDue"
                            sqlValuesC = sqlValuesC & ",@AmountDue"
                        End If
                        If oBill.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oBill.CurrencyRef_ListID)
                            sqlStringC = sqlStringC & ",CurrencyRef_ListID"
                            sqlValuesC = sqlValuesC & ",@CurrencyRef_ListID"
                        End If
                        If oBill.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oBill.CurrencyRef_FullName)
                            sqlStringC = sqlStringC & ",CurrencyRef_FullName"
                            sqlValuesC = sqlValuesC & ",@CurrencyRef_FullName"
                        End If
                        If oBill.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oBill.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlStringC = sqlStringC & ",ExchangeRate"
                            sqlValuesC = sqlValuesC & ",@ExchangeRate"
                        End If
                        If oBill.ClearExpenseLines <> "" Then
                            ' ClearExpenseLines and ClearItemLines are only stored on the bill
                            ' row. This method does not read them when it deletes expense or item
                            ' lines in the child passes, which happens for every bill whatever
                            ' these flags hold.
                            .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(oBill.ClearExpenseLines))
                            sqlStringC = sqlStringC & ",ClearExpenseLines"
                            sqlValuesC = sqlValuesC & ",@ClearExpenseLines"
                        End If
                        If oBill.ClearItemLines <> "" Then
                            .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(oBill.ClearItemLines))
                            sqlStringC = sqlStringC & ",ClearItemLines"
                            sqlValuesC = sqlValuesC & ",@ClearItemLines"
                        End If
                        If oBill.AmountDueInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(oBill.AmountDueInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlStringC = sqlStringC & ",AmountDueInHomeCurrency"
                            sqlValuesC = sqlValuesC & ",@AmountDueInHomeCurrency"
                        End If
                        If oBill.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oBill.RefNumber)
                            sqlStringC = sqlStringC & ",RefNumber"
                            sqlValuesC = sqlValuesC & ",@RefNumber"
                        End If
                        If oBill.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oBill.TermsRef_ListID)
                            sqlStringC = sqlStringC & ",TermsRef_ListID"
                            sqlValuesC = sqlValuesC & ",@TermsRef_ListID"
                        End If
                        If oBill.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oBill.TermsRef_FullName)
                            sqlStringC = sqlStringC & ",TermsRef_FullName"
                            sqlValuesC = sqlValuesC & ",@TermsRef_FullName"
                        End If
                        If oBill.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", oBill.Memo)
                            sqlStringC = sqlStringC & ",Memo"
                            sqlValuesC = sqlValuesC & ",@Memo"
                        End If
                        If oBill.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oBill.IsTaxIncluded))
                            sqlStringC = sqlStringC & ",IsTaxIncluded"
                            sqlValuesC = sqlValuesC & ",@IsTaxIncluded"
                        End If
                        If oBill.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oBill.SalesTaxCodeRef_ListID)
                            sqlStringC = sqlStringC & ",SalesTaxCodeRef_ListID"
                            sqlValuesC = sqlValuesC & ",@SalesTaxCodeRef_ListID"
                        End If
                        If oBill.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oBill.SalesTaxCodeRef_FullName)
                            sqlStringC = sqlStringC & ",SalesTaxCodeRef_FullName"
                            sqlValuesC = sqlValuesC & ",@SalesTaxCodeRef_FullName"
                        End If
                        If oBill.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(oBill.IsPaid))
                            sqlStringC = sqlStringC & ",IsPaid"
                            sqlValuesC = sqlValuesC & ",@IsPaid"
                        End If
                        ' new in v20
                        If oBill.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", oBill.VendorAddress_Addr1)
                            sqlStringC = sqlStringC & ",VendorAddress_Addr1"
                            sqlValuesC = sqlValuesC & ",@VendorAddress_Addr1"
                        End If
                        If oBill.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", oBill.VendorAddress_Addr2)
                            sqlStringC = sqlStringC & ",VendorAddress_Addr2"
                            sqlValuesC = sqlValuesC & ",@VendorAddress_Addr2"
                        End If
                        If oBill.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", oBill.VendorAddress_Addr3)
                            sqlStringC = sqlStringC & ",VendorAddress_Addr3"
                            sqlValuesC = sqlValuesC & ",@VendorAddress_Addr3"
                        End If
                        If oBill.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", oBill.VendorAddress_Addr4)
                            sqlStringC = sqlStringC & ",VendorAddress_Addr4"
                            sqlValuesC = sqlValuesC & ",@VendorAddress_Addr4"
                        End If
                        If oBill.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", oBill.VendorAddress_Addr5)
                            sqlStringC = sqlStringC & ",VendorAddress_Addr5"
                            sqlValuesC = sqlValuesC & ",@VendorAddress_Addr5"
                        End If
                        If oBill.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", oBill.VendorAddress_City)
                            sqlStringC = sqlStringC & ",VendorAddress_City"
                            sqlValuesC = sqlValuesC & ",@VendorAddress_City"
                        End If
                        If oBill.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", oBill.VendorAddress_State)
                            sqlStringC = sqlStringC & ",VendorAddress_State"
                            sqlValuesC = sqlValuesC & ",@VendorAddress_State"
                        End If
                        If oBill.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", oBill.VendorAddress_PostalCode)
                            sqlStringC = sqlStringC & ",VendorAddress_PostalCode"
                            sqlValuesC = sqlValuesC & ",@VendorAddress_PostalCode"
                        End If
                        If oBill.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", oBill.VendorAddress_Country)
                            sqlStringC = sqlStringC & ",VendorAddress_Country"
                            sqlValuesC = sqlValuesC & ",@VendorAddress_Country"
                        End If
                        If oBill.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", oBill.VendorAddress_Note)
                            sqlStringC = sqlStringC & ",VendorAddress_Note"
                            sqlValuesC = sqlValuesC & ",@VendorAddress_Note"
                        End If
                        If oBill.OpenAmount <> "" Then
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(oBill.OpenAmount, Globalization.CultureInfo.InvariantCulture))
                            sqlStringC = sqlStringC & ",OpenAmount"
                            sqlValuesC = sqlValuesC & ",@OpenAmount"
                        End If
                        If oBill.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oBill.ExternalGUID)
                            sqlStringC = sqlStringC & ",ExternalGUID"
                            sqlValuesC = sqlValuesC & ",@ExternalGUID"
                        End If
                        ' as of version 20 
                        'lsData is set to nothing because it is not coming off in related igOptions has a bug.
                        'It is duplicated data to UserDefinedFields.
                        If oBill.UserData <> "" Then
                            ' UserData is written only when non-empty. An empty value on insert
                            ' leaves the column at its default.
                            .Parameters.AddWithValue("@UserData", oBill.UserData)
                            sqlStringC = sqlStringC & ",UserData"
                            sqlValuesC = sqlValuesC & ",@UserData"
                        End If


                        ' The two builders must stay paired in count and order, one placeholder
                        ' per column. With only TxnID and Memo set this gives "INSERT INTO bill (
                        ' TxnID,Memo ) VALUES ( @TxnID,@Memo )". Column order itself does not
                        ' matter because values are bound by name.
                        sqlString = sqlString & sqlStringC.TrimStart(","c) & " ) VALUES ( " & sqlValuesC.TrimStart(","c) & " )"
                        ' The connection is attached only after the text is built. ExecuteNonQuery
                        ' below needs it open, and throws into the Catch otherwise.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlString
                    End With

                    ' When the lookup was skipped and iCnt stayed 0, this insert runs even for a
                    ' TxnID that is already stored. Whether that adds a second row or fails
                    ' depends on the table's keys, and a failure lands in the Catch.
                    commandMySQL.ExecuteNonQuery()
                    ' Incremented only after the insert succeeds; a failed insert is logged in the
                    ' Catch and not counted.
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' commandMySQL may hold the lookup, update or insert command, depending on where
                ' the exception arose, or a command left in the shared field by an earlier bill.
                ' It is disposed either way before the error is recorded.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' A failure anywhere in this bill skips the bill and moves on to the next one.
                ' Failures include the lookup, a conversion or the statement itself. gRowsAdded
                ' and gRowsUpdated are not incremented. sqlString holds the text as far as it got:
                ' the COUNT query, a partly built statement if a conversion threw midway, or the
                ' full statement. Parameter values are not part of that text, so they do not
                ' appear in the log.
                glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & oBill.TxnID & ". " & sqlString & " " & ex.Message, gMyName, False)

                ' NewError receives TableNameQB here. The child passes pass fixed names instead:
                ' "LinkedTxn", "ExpenseLineRet", "ItemLineRet" and "ItemGroupLine".
                NewError(TableNameQB, "Populating MySQL Server db", ex.Message, oBill.TxnID, Nothing)
            End Try


        Next

        'SUB Bill LinkedTxn
        If gSupportSubTablesPopulate Then
            'add all LinkedTxn
            For Each oBill As Bill In _billList
                ' A bill with at least one linked transaction has its old linkedtxnret rows
                ' deleted and replaced. A bill whose list is empty only has the stored rows deleted.
                ' Child rows are written for every bill in the list, including one whose own
                ' insert or update failed above.
                If oBill.linkedTxnList.Count > 0 Then
                    ' The cancel check sits before the delete, so a cancel never falls between
                    ' removing a bill's old rows and inserting its new ones. A cancel here leaves
                    ' earlier bills' child rows written and later bills' untouched.
                    If gCancel Then
                        ' By this point the header loop has finished for every bill, so a cancel
                        ' here leaves all bill rows saved and the child tables only partly
                        ' refreshed.
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    'delete old linkedtxn first
                    DeleteChildRecordFromDB("linkedtxnret", oBill.TxnID)

                    ' The status text is raised once for each bill that has linked transactions,
                    ' so a batch of 50 such bills raises it 50 times.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' iCnt2 is declared inside the If, so it restarts at 0 for each bill. It goes
                    ' up before the insert is tried, so a row that fails still advances the
                    ' progress count.
                    Dim iCnt2 As Long = 0
                    ' Progress here counts this bill's own list and starts again from 1 for the
                    ' next bill; it is not a total across the batch.
                    Dim iCntTot As Long = oBill.linkedTxnList.Count
                    ' The child passes sit outside any bill-level Try. A linkedTxnList that is
                    ' Nothing would throw at the Count test, and a failing DeleteChildRecordFromDB
                    ' call would throw too, and either would end the whole method. Only the
                    ' per-row Try below catches errors.
                    For Each lObj As LinkedTxn In oBill.linkedTxnList
                        Try
                            iCnt2 = iCnt2 + 1
                            ' RecordEvent reports (iCnt2, iCntTot), for example (2, 5) for the
                            ' second of five linked transactions. gRecordSent is not changed in
                            ' any child pass.
                            RaiseEvent RecordEvent(iCnt2, iCntTot)



                            sqlStringC = ""
                            sqlValuesC = ""
                            sqlString = "INSERT INTO linkedtxnret ( "
                            ' A new command is created for each row, so parameters from the
                            ' previous row are never carried over.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnID here belongs to lObj, the linked transaction, not to the
                                ' bill. The bill is referenced only through PARENT_IDKEY, when
                                ' that is set. TxnID is also the fragment without a leading comma,
                                ' so it must be non-empty and stay first.
                                If lObj.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", lObj.TxnID)
                                    sqlStringC = sqlStringC & "TxnID"
                                    sqlValuesC = sqlValuesC & "@TxnID"
                                End If
                                ' TxnType and LinkType are stored as the text received. Nothing
                                ' here limits them to a fixed set of values.
                                If lObj.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", lObj.TxnType)
                                    sqlStringC = sqlStringC & ",TxnType"
                                    sqlValuesC = sqlValuesC & ",@TxnType"
                                End If
                                If lObj.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lObj.TxnDate))
                                    sqlStringC = sqlStringC & ",TxnDate"
                                    sqlValuesC = sqlValuesC & ",@TxnDate"
                                End If
                                If lObj.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", lObj.RefNumber)
                                    sqlStringC = sqlStringC & ",RefNumber"
                                    sqlValuesC = sqlValuesC & ",@RefNumber"
                                End If
                                If lObj.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", lObj.LinkType)
                                    sqlStringC = sqlStringC & ",LinkType"
                                    sqlValuesC = sqlValuesC & ",@LinkType"
                                End If
                                If lObj.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lObj.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlStringC = sqlStringC & ",Amount"
                                    sqlValuesC = sqlValuesC & ",@Amount"
                                End If
                                'add parent idkey
                                If lObj.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is read from the LinkedTxn object itself and is
                                    ' not assigned from oBill in this method.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lObj.PARENT_IDKEY)
                                    sqlStringC = sqlStringC & ",PARENT_IDKEY"
                                    sqlValuesC = sqlValuesC & ",@PARENT_IDKEY"
                                End If
                                'add seqnum
                                If CStr(lObj.SeqNum) <> "" Then
                                    ' Int32.Parse accepts whole numbers only. "3" binds as 3,
                                    ' "3.0" throws FormatException and "3000000000" throws
                                    ' OverflowException. Either exception drops this row through
                                    ' the Catch below.
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(lObj.SeqNum))
                                    sqlStringC = sqlStringC & ",SeqNum"
                                    sqlValuesC = sqlValuesC & ",@SeqNum"
                                End If


                                ' Example with TxnID, TxnType, Amount and SeqNum set: "INSERT INTO
                                ' linkedtxnret ( TxnID,TxnType,Amount,SeqNum ) VALUES (
                                ' @TxnID,@TxnType,@Amount,@SeqNum )".
                                sqlString = sqlString & sqlStringC.TrimStart(","c) & " ) VALUES ( " & sqlValuesC.TrimStart(","c) & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlString
                            End With

                            ' The row count that ExecuteNonQuery returns is discarded, so linked
                            ' transaction rows are never added to gRowsAdded.
                            commandMySQL.ExecuteNonQuery()

                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' A failing linked transaction is skipped and the rest of the list is
                            ' still inserted. Because the old rows were already deleted, the bill
                            ' can end up with fewer rows than its source list.
                            glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & lObj.TxnID & ". " & sqlString & " " & ex.Message, gMyName, False)

                            ' NewError is keyed by the linked transaction's own TxnID, not the
                            ' bill's, so the error record for a linked row does not name the bill
                            ' it belongs to.
                            NewError("LinkedTxn", "Populating MySQL Server db", ex.Message, lObj.TxnID, Nothing)
                        End Try

                    Next
                Else
                    ' This delete runs with no cancel check, for every bill whose list is empty,
                    ' so rows stored by an earlier run are removed even while a cancel is pending.
                    DeleteChildRecordFromDB("linkedtxnret", oBill.TxnID)
                End If
            Next

            'add all ExpenseLineRet
            For Each oBill As Bill In _billList
                ' This pass replaces expense lines the same way linked transactions are replaced
                ' above. A bill with no expense lines only has its stored expenselineret rows
                ' deleted, and the cancel check comes before the delete.
                If oBill.expenseLineRetList.Count > 0 Then
                    ' This is the same cancel test as in the linked pass. Reaching it means every
                    ' bill's linked transactions have already been processed.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    'delete old expenselineret first
                    DeleteChildRecordFromDB("expenselineret", oBill.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    Dim iCnt2 As Long = 0
                    ' The total is this bill's expense line count, so progress restarts for each
                    ' bill.
                    Dim iCntTot As Long = oBill.expenseLineRetList.Count
                    ' Each ExpenseLineRet becomes exactly one expenselineret row. Expense lines
                    ' have no nested lines, unlike item groups.
                    For Each lObj As ExpenseLineRet In oBill.expenseLineRetList
                        Try
                            iCnt2 = iCnt2 + 1
                            RaiseEvent RecordEvent(iCnt2, iCntTot)

                            sqlStringC = ""
                            sqlValuesC = ""
                            sqlString = "INSERT INTO expenselineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID is the fragment without a leading comma, so it must be
                                ' non-empty and stay first for the column list to be valid.
                                If lObj.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", lObj.TxnLineID)
                                    sqlStringC = sqlStringC & "TxnLineID"
                                    sqlValuesC = sqlValuesC & "@TxnLineID"
                                End If
                                ' The account ListID and FullName are written independently. An
                                ' expense line with only the account name still inserts, with no
                                ' ListID column in the statement.
                                If lObj.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", lObj.AccountRef_ListID)
                                    sqlStringC = sqlStringC & ",AccountRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@AccountRef_ListID"
                                End If
                                If lObj.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", lObj.AccountRef_FullName)
                                    sqlStringC = sqlStringC & ",AccountRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@AccountRef_FullName"
                                End If
                                ' An expense line Amount uses the invariant culture. "1,234.50"
                                ' reads as 1234.50, while "1.234,50" throws and skips this line
                                ' only.
                                If lObj.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lObj.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlStringC = sqlStringC & ",Amount"
                                    sqlValuesC = sqlValuesC & ",@Amount"
                                End If
                                If lObj.Memo <> "" Then
                                    .Parameters.AddWithValue("@Memo", lObj.Memo)
                                    sqlStringC = sqlStringC & ",Memo"
                                    sqlValuesC = sqlValuesC & ",@Memo"
                                End If
                                If lObj.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", lObj.CustomerRef_ListID)
                                    sqlStringC = sqlStringC & ",CustomerRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@CustomerRef_ListID"
                                End If
                                If lObj.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", lObj.CustomerRef_FullName)
                                    sqlStringC = sqlStringC & ",CustomerRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@CustomerRef_FullName"
                                End If
                                If lObj.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", lObj.ClassRef_ListID)
                                    sqlStringC = sqlStringC & ",ClassRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@ClassRef_ListID"
                                End If
                                If lObj.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", lObj.ClassRef_FullName)
                                    sqlStringC = sqlStringC & ",ClassRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@ClassRef_FullName"
                                End If
                                If lObj.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", lObj.SalesTaxCodeRef_ListID)
                                    sqlStringC = sqlStringC & ",SalesTaxCodeRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@SalesTaxCodeRef_ListID"
                                End If
                                If lObj.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", lObj.SalesTaxCodeRef_FullName)
                                    sqlStringC = sqlStringC & ",SalesTaxCodeRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is stored as its text and is not mapped to a
                                ' number or a flag.
                                If lObj.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", lObj.BillableStatus)
                                    sqlStringC = sqlStringC & ",BillableStatus"
                                    sqlValuesC = sqlValuesC & ",@BillableStatus"
                                End If
                                If lObj.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", lObj.SalesRepRef_ListID)
                                    sqlStringC = sqlStringC & ",SalesRepRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@SalesRepRef_ListID"
                                End If
                                If lObj.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", lObj.SalesRepRef_FullName)
                                    sqlStringC = sqlStringC & ",SalesRepRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@SalesRepRef_FullName"
                                End If
                                ' Each of CustomField1 to CustomField15 is written only when
                                ' non-empty. Every one sent needs a matching column in
                                ' expenselineret. The same holds for the item and item group
                                ' tables below.
                                If lObj.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", lObj.CustomField1)
                                    sqlStringC = sqlStringC & ",CustomField1"
                                    sqlValuesC = sqlValuesC & ",@CustomField1"
                                End If
                                If lObj.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", lObj.CustomField2)
                                    sqlStringC = sqlStringC & ",CustomField2"
                                    sqlValuesC = sqlValuesC & ",@CustomField2"
                                End If
                                If lObj.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", lObj.CustomField3)
                                    sqlStringC = sqlStringC & ",CustomField3"
                                    sqlValuesC = sqlValuesC & ",@CustomField3"
                                End If
                                If lObj.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", lObj.CustomField4)
                                    sqlStringC = sqlStringC & ",CustomField4"
                                    sqlValuesC = sqlValuesC & ",@CustomField4"
                                End If
                                If lObj.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", lObj.CustomField5)
                                    sqlStringC = sqlStringC & ",CustomField5"
                                    sqlValuesC = sqlValuesC & ",@CustomField5"
                                End If
                                If lObj.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", lObj.CustomField6)
                                    sqlStringC = sqlStringC & ",CustomField6"
                                    sqlValuesC = sqlValuesC & ",@CustomField6"
                                End If
                                If lObj.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", lObj.CustomField7)
                                    sqlStringC = sqlStringC & ",CustomField7"
                                    sqlValuesC = sqlValuesC & ",@CustomField7"
                                End If
                                If lObj.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", lObj.CustomField8)
                                    sqlStringC = sqlStringC & ",CustomField8"
                                    sqlValuesC = sqlValuesC & ",@CustomField8"
                                End If
                                If lObj.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", lObj.CustomField9)
                                    sqlStringC = sqlStringC & ",CustomField9"
                                    sqlValuesC = sqlValuesC & ",@CustomField9"
                                End If
                                If lObj.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", lObj.CustomField10)
                                    sqlStringC = sqlStringC & ",CustomField10"
                                    sqlValuesC = sqlValuesC & ",@CustomField10"
                                End If
                                If lObj.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", lObj.CustomField11)
                                    sqlStringC = sqlStringC & ",CustomField11"
                                    sqlValuesC = sqlValuesC & ",@CustomField11"
                                End If
                                If lObj.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", lObj.CustomField12)
                                    sqlStringC = sqlStringC & ",CustomField12"
                                    sqlValuesC = sqlValuesC & ",@CustomField12"
                                End If
                                If lObj.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", lObj.CustomField13)
                                    sqlStringC = sqlStringC & ",CustomField13"
                                    sqlValuesC = sqlValuesC & ",@CustomField13"
                                End If
                                If lObj.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", lObj.CustomField14)
                                    sqlStringC = sqlStringC & ",CustomField14"
                                    sqlValuesC = sqlValuesC & ",@CustomField14"
                                End If
                                If lObj.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", lObj.CustomField15)
                                    sqlStringC = sqlStringC & ",CustomField15"
                                    sqlValuesC = sqlValuesC & ",@CustomField15"
                                End If
                                'add parent idkey
                                If lObj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lObj.PARENT_IDKEY)
                                    sqlStringC = sqlStringC & ",PARENT_IDKEY"
                                    sqlValuesC = sqlValuesC & ",@PARENT_IDKEY"
                                End If
                                'add seqnum
                                If CStr(lObj.SeqNum) <> "" Then
                                    ' SeqNum must parse as a whole number within Int32 range;
                                    ' anything else throws and the line is skipped.
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(lObj.SeqNum))
                                    sqlStringC = sqlStringC & ",SeqNum"
                                    sqlValuesC = sqlValuesC & ",@SeqNum"
                                End If


                                ' With TxnLineID, AccountRef_ListID, Amount and PARENT_IDKEY set
                                ' this gives "INSERT INTO expenselineret (
                                ' TxnLineID,AccountRef_ListID,Amount,PARENT_IDKEY ) VALUES (
                                ' @TxnLineID,@AccountRef_ListID,@Amount,@PARENT_IDKEY )".
                                sqlString = sqlString & sqlStringC.TrimStart(","c) & " ) VALUES ( " & sqlValuesC.TrimStart(","c) & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlString
                            End With

                            commandMySQL.ExecuteNonQuery()

                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' A failing expense line is skipped and the remaining lines still go
                            ' in, so after the delete above a bill can end up with only part of
                            ' its expense lines.
                            glog.LogEntry(gError, "Error Populating MySQL Server db. TxnLineID:" & lObj.TxnLineID & ". " & sqlString & " " & ex.Message, gMyName, False)

                            ' The error is keyed by the expense line's TxnLineID. The bill's TxnID
                            ' does not appear in the NewError call.
                            NewError("ExpenseLineRet", "Populating MySQL Server db", ex.Message, lObj.TxnLineID, Nothing)
                        End Try

                    Next
                Else
                    DeleteChildRecordFromDB("expenselineret", oBill.TxnID)
                End If
            Next
            'loop for ItemLineRet
            For Each oBill As Bill In _billList
                ' A bill with no item lines only has its existing itemlineret rows deleted.
                ' The cancel check again sits before the delete so a cancel never lands between
                ' delete and insert.
                If oBill.itemLineRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    'delete old itemlineret first
                    DeleteChildRecordFromDB("itemlineret", oBill.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim iCnt2 As Long = 0
                    ' Progress restarts for each bill's item lines.
                    Dim iCntTot As Long = oBill.itemLineRetList.Count
                    ' This pass covers only the bill's direct item lines. Lines that belong to an
                    ' item group are written later from the group pass, into the same itemlineret
                    ' table.
                    For Each lObj As ItemLineRet In oBill.itemLineRetList
                        Try
                            iCnt2 = iCnt2 + 1
                            RaiseEvent RecordEvent(iCnt2, iCntTot)


                            sqlStringC = ""
                            sqlValuesC = ""
                            sqlString = "INSERT INTO itemlineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID must be non-empty and stay first, since every later
                                ' fragment carries the leading comma.
                                If lObj.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", lObj.TxnLineID)
                                    sqlStringC = sqlStringC & "TxnLineID"
                                    sqlValuesC = sqlValuesC & "@TxnLineID"
                                End If
                                If lObj.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", lObj.ItemRef_ListID)
                                    sqlStringC = sqlStringC & ",ItemRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@ItemRef_ListID"
                                End If
                                If lObj.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", lObj.ItemRef_FullName)
                                    sqlStringC = sqlStringC & ",ItemRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@ItemRef_FullName"
                                End If
                                If lObj.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", lObj.SalesRepRef_ListID)
                                    sqlStringC = sqlStringC & ",SalesRepRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@SalesRepRef_ListID"
                                End If
                                If lObj.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", lObj.SalesRepRef_FullName)
                                    sqlStringC = sqlStringC & ",SalesRepRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@SalesRepRef_FullName"
                                End If
                                ' The inventory site and the site location are two separate pairs.
                                ' Each of the four values is optional and tested on its own.
                                If lObj.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", lObj.InvSiteRef_ListID)
                                    sqlStringC = sqlStringC & ",InvSiteRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@InvSiteRef_ListID"
                                End If
                                If lObj.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", lObj.InvSiteRef_FullName)
                                    sqlStringC = sqlStringC & ",InvSiteRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@InvSiteRef_FullName"
                                End If
                                If lObj.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", lObj.InvSiteLocRef_ListID)
                                    sqlStringC = sqlStringC & ",InvSiteLocRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@InvSiteLocRef_ListID"
                                End If
                                If lObj.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", lObj.InvSiteLocRef_FullName)
                                    sqlStringC = sqlStringC & ",InvSiteLocRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are stored as text, and nothing here
                                ' requires either one or both.
                                If lObj.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", lObj.SerialNumber)
                                    sqlStringC = sqlStringC & ",SerialNumber"
                                    sqlValuesC = sqlValuesC & ",@SerialNumber"
                                End If
                                If lObj.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", lObj.LotNumber)
                                    sqlStringC = sqlStringC & ",LotNumber"
                                    sqlValuesC = sqlValuesC & ",@LotNumber"
                                End If
                                If lObj.Desc <> "" Then
                                    ' Both the column and the parameter are named Description, not
                                    ' Desc. DESC is a reserved word in MySQL and would need
                                    ' quoting as a column name.
                                    .Parameters.AddWithValue("@Description", lObj.Desc)
                                    sqlStringC = sqlStringC & ",Description"
                                    sqlValuesC = sqlValuesC & ",@Description"
                                End If
                                If lObj.Quantity <> "" Then
                                    ' Quantity, Cost and Amount go through Convert.ToDecimal with
                                    ' the invariant culture. Text that does not parse skips this
                                    ' line only, not the bill.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(lObj.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlStringC = sqlStringC & ",Quantity"
                                    sqlValuesC = sqlValuesC & ",@Quantity"
                                End If
                                ' UnitOfMeasure is free text here and is not checked against
                                ' OverrideUOMSetRef.
                                If lObj.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", lObj.UnitOfMeasure)
                                    sqlStringC = sqlStringC & ",UnitOfMeasure"
                                    sqlValuesC = sqlValuesC & ",@UnitOfMeasure"
                                End If
                                If lObj.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", lObj.OverrideUOMSetRef_ListID)
                                    sqlStringC = sqlStringC & ",OverrideUOMSetRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@OverrideUOMSetRef_ListID"
                                End If
                                If lObj.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", lObj.OverrideUOMSetRef_FullName)
                                    sqlStringC = sqlStringC & ",OverrideUOMSetRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Cost and Amount are parsed independently, and Amount is not
                                ' computed as Quantity times Cost. Quantity "2", Cost "10.00" and
                                ' Amount "25.00" are stored as those three values.
                                If lObj.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(lObj.Cost, Globalization.CultureInfo.InvariantCulture))
                                    sqlStringC = sqlStringC & ",Cost"
                                    sqlValuesC = sqlValuesC & ",@Cost"
                                End If
                                If lObj.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lObj.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlStringC = sqlStringC & ",Amount"
                                    sqlValuesC = sqlValuesC & ",@Amount"
                                End If
                                If lObj.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", lObj.CustomerRef_ListID)
                                    sqlStringC = sqlStringC & ",CustomerRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@CustomerRef_ListID"
                                End If
                                If lObj.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", lObj.CustomerRef_FullName)
                                    sqlStringC = sqlStringC & ",CustomerRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@CustomerRef_FullName"
                                End If
                                If lObj.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", lObj.ClassRef_ListID)
                                    sqlStringC = sqlStringC & ",ClassRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@ClassRef_ListID"
                                End If
                                If lObj.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", lObj.ClassRef_FullName)
                                    sqlStringC = sqlStringC & ",ClassRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@ClassRef_FullName"
                                End If
                                If lObj.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", lObj.SalesTaxCodeRef_ListID)
                                    sqlStringC = sqlStringC & ",SalesTaxCodeRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@SalesTaxCodeRef_ListID"
                                End If
                                If lObj.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", lObj.SalesTaxCodeRef_FullName)
                                    sqlStringC = sqlStringC & ",SalesTaxCodeRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@SalesTaxCodeRef_FullName"
                                End If
                                If lObj.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", lObj.BillableStatus)
                                    sqlStringC = sqlStringC & ",BillableStatus"
                                    sqlValuesC = sqlValuesC & ",@BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID refer to another transaction and
                                ' its line. They are stored as text and not looked up.
                                If lObj.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", lObj.LinkedTxnID)
                                    sqlStringC = sqlStringC & ",LinkedTxnID"
                                    sqlValuesC = sqlValuesC & ",@LinkedTxnID"
                                End If
                                If lObj.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", lObj.LinkedTxnLineID)
                                    sqlStringC = sqlStringC & ",LinkedTxnLineID"
                                    sqlValuesC = sqlValuesC & ",@LinkedTxnLineID"
                                End If
                                If lObj.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", lObj.CustomField1)
                                    sqlStringC = sqlStringC & ",CustomField1"
                                    sqlValuesC = sqlValuesC & ",@CustomField1"
                                End If
                                If lObj.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", lObj.CustomField2)
                                    sqlStringC = sqlStringC & ",CustomField2"
                                    sqlValuesC = sqlValuesC & ",@CustomField2"
                                End If
                                If lObj.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", lObj.CustomField3)
                                    sqlStringC = sqlStringC & ",CustomField3"
                                    sqlValuesC = sqlValuesC & ",@CustomField3"
                                End If
                                If lObj.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", lObj.CustomField4)
                                    sqlStringC = sqlStringC & ",CustomField4"
                                    sqlValuesC = sqlValuesC & ",@CustomField4"
                                End If
                                If lObj.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", lObj.CustomField5)
                                    sqlStringC = sqlStringC & ",CustomField5"
                                    sqlValuesC = sqlValuesC & ",@CustomField5"
                                End If
                                If lObj.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", lObj.CustomField6)
                                    sqlStringC = sqlStringC & ",CustomField6"
                                    sqlValuesC = sqlValuesC & ",@CustomField6"
                                End If
                                If lObj.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", lObj.CustomField7)
                                    sqlStringC = sqlStringC & ",CustomField7"
                                    sqlValuesC = sqlValuesC & ",@CustomField7"
                                End If
                                If lObj.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", lObj.CustomField8)
                                    sqlStringC = sqlStringC & ",CustomField8"
                                    sqlValuesC = sqlValuesC & ",@CustomField8"
                                End If
                                If lObj.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", lObj.CustomField9)
                                    sqlStringC = sqlStringC & ",CustomField9"
                                    sqlValuesC = sqlValuesC & ",@CustomField9"
                                End If
                                If lObj.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", lObj.CustomField10)
                                    sqlStringC = sqlStringC & ",CustomField10"
                                    sqlValuesC = sqlValuesC & ",@CustomField10"
                                End If
                                If lObj.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", lObj.CustomField11)
                                    sqlStringC = sqlStringC & ",CustomField11"
                                    sqlValuesC = sqlValuesC & ",@CustomField11"
                                End If
                                If lObj.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", lObj.CustomField12)
                                    sqlStringC = sqlStringC & ",CustomField12"
                                    sqlValuesC = sqlValuesC & ",@CustomField12"
                                End If
                                If lObj.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", lObj.CustomField13)
                                    sqlStringC = sqlStringC & ",CustomField13"
                                    sqlValuesC = sqlValuesC & ",@CustomField13"
                                End If
                                If lObj.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", lObj.CustomField14)
                                    sqlStringC = sqlStringC & ",CustomField14"
                                    sqlValuesC = sqlValuesC & ",@CustomField14"
                                End If
                                If lObj.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", lObj.CustomField15)
                                    sqlStringC = sqlStringC & ",CustomField15"
                                    sqlValuesC = sqlValuesC & ",@CustomField15"
                                End If
                                '	This field Is to Set the Parent of this record containing the Foreign idkey of the parent table. 
                                If lObj.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY and GroupPARENT_IDKEY are both passed as text
                                    ' and written only when non-empty.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lObj.PARENT_IDKEY)
                                    sqlStringC = sqlStringC & ",PARENT_IDKEY"
                                    sqlValuesC = sqlValuesC & ",@PARENT_IDKEY"
                                End If
                                '	This field Is to Set the Parent of this record containing the Foreign idkey of the ItemGroupLineRet  If this field contains data, then the PARENT_llKEY above should be the parent of the ItemGroupLineRet row.
                                If lObj.GroupPARENT_IDKEY <> "" Then
                                    ' A direct item line carries GroupPARENT_IDKEY only if its
                                    ' object already holds one. This method does not set it.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", lObj.GroupPARENT_IDKEY)
                                    sqlStringC = sqlStringC & ",GroupPARENT_IDKEY"
                                    sqlValuesC = sqlValuesC & ",@GroupPARENT_IDKEY"
                                End If
                                'add seqnum
                                If CStr(lObj.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(lObj.SeqNum))
                                    sqlStringC = sqlStringC & ",SeqNum"
                                    sqlValuesC = sqlValuesC & ",@SeqNum"
                                End If


                                ' Example with TxnLineID, ItemRef_ListID and Amount set: "INSERT
                                ' INTO itemlineret ( TxnLineID,ItemRef_ListID,Amount ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Amount )".
                                sqlString = sqlString & sqlStringC.TrimStart(","c) & " ) VALUES ( " & sqlValuesC.TrimStart(","c) & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlString
                            End With
                            ' These inserts are not placed between START TRANSACTION and COMMIT as
                            ' a group's child lines are. Each item line that succeeds stays
                            ' written even when a later line of the same bill fails.
                            commandMySQL.ExecuteNonQuery()

                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' The value logged here is the line's TxnLineID. A failing item line
                            ' is skipped and the rest are still inserted.
                            glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & lObj.TxnLineID & ". " & sqlString & " " & ex.Message, gMyName, False)

                            NewError("ItemLineRet", "Populating MySQL Server db", ex.Message, lObj.TxnLineID, Nothing)
                        End Try

                    Next
                Else
                    DeleteChildRecordFromDB("itemlineret", oBill.TxnID)
                End If
            Next
            'loop for ItemGroupLineRet
            For Each oBill As Bill In _billList
                ' This loop comes after the ItemLineRet loop, so each group's child lines are
                ' written to itemlineret after the bill-level itemlineret delete has already run
                ' for this batch. Moving this loop ahead of that one would put that delete after
                ' these inserts.
                If oBill.itemGroupLineRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    'delete old itemgrouplineret first
                    DeleteChildRecordFromDB("itemgrouplineret", oBill.TxnID)

                    ' This runs once per bill that has at least one group line; a bill without
                    ' group lines only has its stored itemgrouplineret rows deleted.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim iCnt2 As Long = 0
                    ' The total counts group lines only; their child lines are not included in
                    ' this progress figure.
                    Dim iCntTot As Long = oBill.itemGroupLineRetList.Count
                    ' A bill's groups are handled one after another, each with its own delete and
                    ' reinsert of child lines. A failure in one group does not stop the next
                    ' group.
                    For Each lObj As ItemGroupLineRet In oBill.itemGroupLineRetList
                        ' This Try covers the group row, the delete and every child line. If, say,
                        ' the third child fails, the remaining children of that group are not
                        ' written, and the delete and the children inserted before it are rolled
                        ' back. The error is logged under the group's TxnLineID, with sqlString
                        ' holding the failing child statement.
                        Try
                            iCnt2 = iCnt2 + 1
                            RaiseEvent RecordEvent(iCnt2, iCntTot)


                            sqlStringC = ""
                            sqlValuesC = ""
                            ' The group row goes to itemgrouplineret, and its child lines go to
                            ' itemlineret further down in the same Try.
                            sqlString = "INSERT INTO itemgrouplineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID must be non-empty and stay first for the column list
                                ' to be valid.
                                If lObj.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", lObj.TxnLineID)
                                    sqlStringC = sqlStringC & "TxnLineID"
                                    sqlValuesC = sqlValuesC & "@TxnLineID"
                                End If
                                If lObj.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", lObj.ItemRef_ListID)
                                    sqlStringC = sqlStringC & ",ItemRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@ItemRef_ListID"
                                End If
                                If lObj.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", lObj.ItemRef_FullName)
                                    sqlStringC = sqlStringC & ",ItemRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@ItemRef_FullName"
                                End If
                                ' ItemGroupRef names the group item. ItemRef_ListID and
                                ' ItemRef_FullName above are also written when present, so a group
                                ' row can carry both references.
                                If lObj.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", lObj.ItemGroupRef_ListID)
                                    sqlStringC = sqlStringC & ",ItemGroupRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@ItemGroupRef_ListID"
                                End If
                                If lObj.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", lObj.ItemGroupRef_FullName)
                                    sqlStringC = sqlStringC & ",ItemGroupRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@ItemGroupRef_FullName"
                                End If
                                If lObj.Desc <> "" Then
                                    ' This is the same Description column and parameter name used
                                    ' for item lines.
                                    .Parameters.AddWithValue("@Description", lObj.Desc)
                                    sqlStringC = sqlStringC & ",Description"
                                    sqlValuesC = sqlValuesC & ",@Description"
                                End If
                                ' The group Quantity is parsed like item quantities. It is stored
                                ' as is and is not applied to the child lines.
                                If lObj.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(lObj.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlStringC = sqlStringC & ",Quantity"
                                    sqlValuesC = sqlValuesC & ",@Quantity"
                                End If
                                If lObj.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", lObj.UnitOfMeasure)
                                    sqlStringC = sqlStringC & ",UnitOfMeasure"
                                    sqlValuesC = sqlValuesC & ",@UnitOfMeasure"
                                End If
                                If lObj.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", lObj.OverrideUOMSetRef_ListID)
                                    sqlStringC = sqlStringC & ",OverrideUOMSetRef_ListID"
                                    sqlValuesC = sqlValuesC & ",@OverrideUOMSetRef_ListID"
                                End If
                                If lObj.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", lObj.OverrideUOMSetRef_FullName)
                                    sqlStringC = sqlStringC & ",OverrideUOMSetRef_FullName"
                                    sqlValuesC = sqlValuesC & ",@OverrideUOMSetRef_FullName"
                                End If
                                If lObj.TotalAmount <> "" Then
                                    ' TotalAmount is parsed with the invariant culture; a value that
                                    ' fails stops this group and all of its child lines.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(lObj.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlStringC = sqlStringC & ",TotalAmount"
                                    sqlValuesC = sqlValuesC & ",@TotalAmount"
                                End If
                                ' Group rows carry their own CustomField1 to CustomField15,
                                ' written independently of the same-named fields on their child
                                ' lines.
                                If lObj.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", lObj.CustomField1)
                                    sqlStringC = sqlStringC & ",CustomField1"
                                    sqlValuesC = sqlValuesC & ",@CustomField1"
                                End If
                                If lObj.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", lObj.CustomField2)
                                    sqlStringC = sqlStringC & ",CustomField2"
                                    sqlValuesC = sqlValuesC & ",@CustomField2"
                                End If
                                If lObj.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", lObj.CustomField3)
                                    sqlStringC = sqlStringC & ",CustomField3"
                                    sqlValuesC = sqlValuesC & ",@CustomField3"
                                End If
                                If lObj.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", lObj.CustomField4)
                                    sqlStringC = sqlStringC & ",CustomField4"
                                    sqlValuesC = sqlValuesC & ",@CustomField4"
                                End If
                                If lObj.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", lObj.CustomField5)
                                    sqlStringC = sqlStringC & ",CustomField5"
                                    sqlValuesC = sqlValuesC & ",@CustomField5"
                                End If
                                If lObj.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", lObj.CustomField6)
                                    sqlStringC = sqlStringC & ",CustomField6"
                                    sqlValuesC = sqlValuesC & ",@CustomField6"
                                End If
                                If lObj.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", lObj.CustomField7)
                                    sqlStringC = sqlStringC & ",CustomField7"
                                    sqlValuesC = sqlValuesC & ",@CustomField7"
                                End If
                                If lObj.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", lObj.CustomField8)
                                    sqlStringC = sqlStringC & ",CustomField8"
                                    sqlValuesC = sqlValuesC & ",@CustomField8"
                                End If
                                If lObj.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", lObj.CustomField9)
                                    sqlStringC = sqlStringC & ",CustomField9"
                                    sqlValuesC = sqlValuesC & ",@CustomField9"
                                End If
                                If lObj.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", lObj.CustomField10)
                                    sqlStringC = sqlStringC & ",CustomField10"
                                    sqlValuesC = sqlValuesC & ",@CustomField10"
                                End If
                                If lObj.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", lObj.CustomField11)
                                    sqlStringC = sqlStringC & ",CustomField11"
                                    sqlValuesC = sqlValuesC & ",@CustomField11"
                                End If
                                If lObj.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", lObj.CustomField12)
                                    sqlStringC = sqlStringC & ",CustomField12"
                                    sqlValuesC = sqlValuesC & ",@CustomField12"
                                End If
                                If lObj.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", lObj.CustomField13)
                                    sqlStringC = sqlStringC & ",CustomField13"
                                    sqlValuesC = sqlValuesC & ",@CustomField13"
                                End If
                                If lObj.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", lObj.CustomField14)
                                    sqlStringC = sqlStringC & ",CustomField14"
                                    sqlValuesC = sqlValuesC & ",@CustomField14"
                                End If
                                If lObj.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", lObj.CustomField15)
                                    sqlStringC = sqlStringC & ",CustomField15"
                                    sqlValuesC = sqlValuesC & ",@CustomField15"
                                End If
                                '	This field is to Set the Parent of this record containing the Foreign idkey of the parent table. 
                                If lObj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lObj.PARENT_IDKEY)
                                    sqlStringC = sqlStringC & ",PARENT_IDKEY"
                                    sqlValuesC = sqlValuesC & ",@PARENT_IDKEY"
                                End If
                                'add seqnum
                                If CStr(lObj.SeqNum) <> "" Then
                                    ' A bad group SeqNum throws before the group insert, so
                                    ' nothing for this group is written. The Catch still calls
                                    ' RollbackMySQLTxn even though START TRANSACTION has not been
                                    ' sent yet.
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(lObj.SeqNum))
                                    sqlStringC = sqlStringC & ",SeqNum"
                                    sqlValuesC = sqlValuesC & ",@SeqNum"
                                End If


                                ' With TxnLineID, ItemGroupRef_ListID, Quantity and TotalAmount
                                ' set this gives "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,Quantity,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@Quantity,@TotalAmount )".
                                sqlString = sqlString & sqlStringC.TrimStart(","c) & " ) VALUES ( " & sqlValuesC.TrimStart(","c) & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlString
                            End With
                            ' The group row is written before its child lines. If this insert
                            ' fails, the delete and child inserts below are skipped for this
                            ' group.
                            commandMySQL.ExecuteNonQuery()


                            'now delete all data from itemlineret if child
                            ExecMySQLTxnText("START TRANSACTION")
                            ' This delete passes the group's TxnLineID as the key instead of the
                            ' bill's TxnID. The group row itself was inserted before START
                            ' TRANSACTION, so it falls outside the span that COMMIT or the
                            ' rollback closes.
                            DeleteChildRecordFromDB("itemlineret", lObj.TxnLineID)

                            ' A group's child lines go into itemlineret, the same table the
                            ' bill-level ItemLineRet loop fills. This inner loop has no cancel
                            ' check and raises no RecordEvent, so a group with many child lines
                            ' shows as a single progress step.
                            For Each lObjC As ItemLineRet In lObj.itemLineRetList

                                ' The builders are cleared for each child line so that no column
                                ' from the group row or the previous child carries into this
                                ' statement.
                                sqlStringC = ""
                                sqlValuesC = ""
                                ' Child lines use the same itemlineret column set as direct item
                                ' lines, including GroupPARENT_IDKEY.
                                sqlString = "INSERT INTO itemlineret ( "
                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    .Parameters.Clear()

                                    ' Each child line must also have a non-empty TxnLineID, since
                                    ' it is the only fragment without a leading comma.
                                    If lObjC.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", lObjC.TxnLineID)
                                        sqlStringC = sqlStringC & "TxnLineID"
                                        sqlValuesC = sqlValuesC & "@TxnLineID"
                                    End If
                                    If lObjC.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", lObjC.ItemRef_ListID)
                                        sqlStringC = sqlStringC & ",ItemRef_ListID"
                                        sqlValuesC = sqlValuesC & ",@ItemRef_ListID"
                                    End If
                                    If lObjC.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", lObjC.ItemRef_FullName)
                                        sqlStringC = sqlStringC & ",ItemRef_FullName"
                                        sqlValuesC = sqlValuesC & ",@ItemRef_FullName"
                                    End If
                                    If lObjC.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", lObjC.SalesRepRef_ListID)
                                        sqlStringC = sqlStringC & ",SalesRepRef_ListID"
                                        sqlValuesC = sqlValuesC & ",@SalesRepRef_ListID"
                                    End If
                                    If lObjC.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", lObjC.SalesRepRef_FullName)
                                        sqlStringC = sqlStringC & ",SalesRepRef_FullName"
                                        sqlValuesC = sqlValuesC & ",@SalesRepRef_FullName"
                                    End If
                                    If lObjC.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", lObjC.InvSiteRef_ListID)
                                        sqlStringC = sqlStringC & ",InvSiteRef_ListID"
                                        sqlValuesC = sqlValuesC & ",@InvSiteRef_ListID"
                                    End If
                                    If lObjC.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", lObjC.InvSiteRef_FullName)
                                        sqlStringC = sqlStringC & ",InvSiteRef_FullName"
                                        sqlValuesC = sqlValuesC & ",@InvSiteRef_FullName"
                                    End If
                                    If lObjC.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", lObjC.InvSiteLocRef_ListID)
                                        sqlStringC = sqlStringC & ",InvSiteLocRef_ListID"
                                        sqlValuesC = sqlValuesC & ",@InvSiteLocRef_ListID"
                                    End If
                                    If lObjC.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", lObjC.InvSiteLocRef_FullName)
                                        sqlStringC = sqlStringC & ",InvSiteLocRef_FullName"
                                        sqlValuesC = sqlValuesC & ",@InvSiteLocRef_FullName"
                                    End If
                                    If lObjC.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", lObjC.SerialNumber)
                                        sqlStringC = sqlStringC & ",SerialNumber"
                                        sqlValuesC = sqlValuesC & ",@SerialNumber"
                                    End If
                                    If lObjC.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", lObjC.LotNumber)
                                        sqlStringC = sqlStringC & ",LotNumber"
                                        sqlValuesC = sqlValuesC & ",@LotNumber"
                                    End If
                                    If lObjC.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", lObjC.Desc)
                                        sqlStringC = sqlStringC & ",Description"
                                        sqlValuesC = sqlValuesC & ",@Description"
                                    End If
                                    If lObjC.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(lObjC.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        sqlStringC = sqlStringC & ",Quantity"
                                        sqlValuesC = sqlValuesC & ",@Quantity"
                                    End If
                                    If lObjC.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", lObjC.UnitOfMeasure)
                                        sqlStringC = sqlStringC & ",UnitOfMeasure"
                                        sqlValuesC = sqlValuesC & ",@UnitOfMeasure"
                                    End If
                                    If lObjC.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", lObjC.OverrideUOMSetRef_ListID)
                                        sqlStringC = sqlStringC & ",OverrideUOMSetRef_ListID"
                                        sqlValuesC = sqlValuesC & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If lObjC.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", lObjC.OverrideUOMSetRef_FullName)
                                        sqlStringC = sqlStringC & ",OverrideUOMSetRef_FullName"
                                        sqlValuesC = sqlValuesC & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If lObjC.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(lObjC.Cost, Globalization.CultureInfo.InvariantCulture))
                                        sqlStringC = sqlStringC & ",Cost"
                                        sqlValuesC = sqlValuesC & ",@Cost"
                                    End If
                                    ' A child's Amount is parsed on its own. The children's
                                    ' amounts are not summed or compared against the group's
                                    ' TotalAmount.
                                    If lObjC.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lObjC.Amount, Globalization.CultureInfo.InvariantCulture))
                                        sqlStringC = sqlStringC & ",Amount"
                                        sqlValuesC = sqlValuesC & ",@Amount"
                                    End If
                                    If lObjC.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", lObjC.CustomerRef_ListID)
                                        sqlStringC = sqlStringC & ",CustomerRef_ListID"
                                        sqlValuesC = sqlValuesC & ",@CustomerRef_ListID"
                                    End If
                                    If lObjC.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", lObjC.CustomerRef_FullName)
                                        sqlStringC = sqlStringC & ",CustomerRef_FullName"
                                        sqlValuesC = sqlValuesC & ",@CustomerRef_FullName"
                                    End If
                                    If lObjC.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", lObjC.ClassRef_ListID)
                                        sqlStringC = sqlStringC & ",ClassRef_ListID"
                                        sqlValuesC = sqlValuesC & ",@ClassRef_ListID"
                                    End If
                                    If lObjC.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", lObjC.ClassRef_FullName)
                                        sqlStringC = sqlStringC & ",ClassRef_FullName"
                                        sqlValuesC = sqlValuesC & ",@ClassRef_FullName"
                                    End If
                                    If lObjC.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", lObjC.SalesTaxCodeRef_ListID)
                                        sqlStringC = sqlStringC & ",SalesTaxCodeRef_ListID"
                                        sqlValuesC = sqlValuesC & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If lObjC.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", lObjC.SalesTaxCodeRef_FullName)
                                        sqlStringC = sqlStringC & ",SalesTaxCodeRef_FullName"
                                        sqlValuesC = sqlValuesC & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If lObjC.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", lObjC.BillableStatus)
                                        sqlStringC = sqlStringC & ",BillableStatus"
                                        sqlValuesC = sqlValuesC & ",@BillableStatus"
                                    End If
                                    If lObjC.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", lObjC.LinkedTxnID)
                                        sqlStringC = sqlStringC & ",LinkedTxnID"
                                        sqlValuesC = sqlValuesC & ",@LinkedTxnID"
                                    End If
                                    If lObjC.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", lObjC.LinkedTxnLineID)
                                        sqlStringC = sqlStringC & ",LinkedTxnLineID"
                                        sqlValuesC = sqlValuesC & ",@LinkedTxnLineID"
                                    End If
                                    If lObjC.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", lObjC.CustomField1)
                                        sqlStringC = sqlStringC & ",CustomField1"
                                        sqlValuesC = sqlValuesC & ",@CustomField1"
                                    End If
                                    If lObjC.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", lObjC.CustomField2)
                                        sqlStringC = sqlStringC & ",CustomField2"
                                        sqlValuesC = sqlValuesC & ",@CustomField2"
                                    End If
                                    If lObjC.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", lObjC.CustomField3)
                                        sqlStringC = sqlStringC & ",CustomField3"
                                        sqlValuesC = sqlValuesC & ",@CustomField3"
                                    End If
                                    If lObjC.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", lObjC.CustomField4)
                                        sqlStringC = sqlStringC & ",CustomField4"
                                        sqlValuesC = sqlValuesC & ",@CustomField4"
                                    End If
                                    If lObjC.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", lObjC.CustomField5)
                                        sqlStringC = sqlStringC & ",CustomField5"
                                        sqlValuesC = sqlValuesC & ",@CustomField5"
                                    End If
                                    If lObjC.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", lObjC.CustomField6)
                                        sqlStringC = sqlStringC & ",CustomField6"
                                        sqlValuesC = sqlValuesC & ",@CustomField6"
                                    End If
                                    If lObjC.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", lObjC.CustomField7)
                                        sqlStringC = sqlStringC & ",CustomField7"
                                        sqlValuesC = sqlValuesC & ",@CustomField7"
                                    End If
                                    If lObjC.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", lObjC.CustomField8)
                                        sqlStringC = sqlStringC & ",CustomField8"
                                        sqlValuesC = sqlValuesC & ",@CustomField8"
                                    End If
                                    If lObjC.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", lObjC.CustomField9)
                                        sqlStringC = sqlStringC & ",CustomField9"
                                        sqlValuesC = sqlValuesC & ",@CustomField9"
                                    End If
                                    If lObjC.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", lObjC.CustomField10)
                                        sqlStringC = sqlStringC & ",CustomField10"
                                        sqlValuesC = sqlValuesC & ",@CustomField10"
                                    End If
                                    If lObjC.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", lObjC.CustomField11)
                                        sqlStringC = sqlStringC & ",CustomField11"
                                        sqlValuesC = sqlValuesC & ",@CustomField11"
                                    End If
                                    If lObjC.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", lObjC.CustomField12)
                                        sqlStringC = sqlStringC & ",CustomField12"
                                        sqlValuesC = sqlValuesC & ",@CustomField12"
                                    End If
                                    If lObjC.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", lObjC.CustomField13)
                                        sqlStringC = sqlStringC & ",CustomField13"
                                        sqlValuesC = sqlValuesC & ",@CustomField13"
                                    End If
                                    If lObjC.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", lObjC.CustomField14)
                                        sqlStringC = sqlStringC & ",CustomField14"
                                        sqlValuesC = sqlValuesC & ",@CustomField14"
                                    End If
                                    If lObjC.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", lObjC.CustomField15)
                                        sqlStringC = sqlStringC & ",CustomField15"
                                        sqlValuesC = sqlValuesC & ",@CustomField15"
                                    End If
                                    '	This field Is to Set the Parent of this record containing the Foreign idkey of the parent table. 
                                    If lObjC.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", lObjC.PARENT_IDKEY)
                                        sqlStringC = sqlStringC & ",PARENT_IDKEY"
                                        sqlValuesC = sqlValuesC & ",@PARENT_IDKEY"
                                    End If
                                    '	This field Is to Set the Parent of this record containing the Foreign idkey of the ItemGroupLineRet  If this field contains data, then the PARENT_llKEY above should be the parent of the ItemGroupLineRet row.
                                    If lObjC.GroupPARENT_IDKEY <> "" Then
                                        ' GroupPARENT_IDKEY is taken from the child object as it
                                        ' stands. This loop does not fill it from the group's own
                                        ' fields.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", lObjC.GroupPARENT_IDKEY)
                                        sqlStringC = sqlStringC & ",GroupPARENT_IDKEY"
                                        sqlValuesC = sqlValuesC & ",@GroupPARENT_IDKEY"
                                    End If
                                    'add seqnum
                                    If CStr(lObjC.SeqNum) <> "" Then
                                        ' A child SeqNum that is not a whole number throws here,
                                        ' which ends the Try for the whole group and skips this
                                        ' group's remaining child lines.
                                        .Parameters.AddWithValue("@SeqNum", Int32.Parse(lObjC.SeqNum))
                                        sqlStringC = sqlStringC & ",SeqNum"
                                        sqlValuesC = sqlValuesC & ",@SeqNum"
                                    End If


                                    ' Each child line is a separate INSERT run on its own, one
                                    ' ExecuteNonQuery per line.
                                    sqlString = sqlString & sqlStringC.TrimStart(","c) & " ) VALUES ( " & sqlValuesC.TrimStart(","c) & " )"
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlString
                                End With
                                ' The returned row count is discarded, so group rows and their
                                ' child rows are never added to gRowsAdded.
                                commandMySQL.ExecuteNonQuery()

                            Next
                            ' COMMIT is reached only after every child of the group has been
                            ' inserted. A group with an empty itemLineRetList still runs the
                            ' delete and commits, which leaves that group with no child lines
                            ' stored.
                            ExecMySQLTxnText("COMMIT")

                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' RollbackMySQLTxn is called on every failure in this Try. That
                            ' includes a failing group insert or group conversion that occurs
                            ' before START TRANSACTION was sent.
                            RollbackMySQLTxn()
                            ' The failing statement could be the group row or any one of its child
                            ' lines. The log always shows the group's TxnLineID, while sqlString
                            ' shows whichever statement was being built or run.
                            glog.LogEntry(gError, "Error Populating MySQL Server db. TxnLineID:" & lObj.TxnLineID & ". " & sqlString & " " & ex.Message, gMyName, False)

                            NewError("ItemGroupLine", "Populating MySQL Server db", ex.Message, lObj.TxnLineID, Nothing)
                        End Try

                    Next
                Else
                    ' A bill with no group lines has only its itemgrouplineret rows deleted here.
                    ' This branch makes no itemlineret delete of its own, since the delete keyed
                    ' by a group's TxnLineID runs only inside the loop above.
                    DeleteChildRecordFromDB("itemgrouplineret", oBill.TxnID)
                End If
            Next
        End If
    End Sub


End Class
