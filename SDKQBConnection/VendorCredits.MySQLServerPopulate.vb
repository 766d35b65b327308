Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Data
Imports MySql.Data.MySqlClient

Partial Public Class VendorCredits


#Region "MySQL Server Populate"

    ''' <summary>
    ''' Writes each credit's header row into vendorcredit, updating it when the lookup finds its
    ''' TxnID and inserting it otherwise. When gSupportSubTablesPopulate is set, it then rewrites
    ''' four child tables in fixed order: linked transactions, expense lines, item lines, then item
    ''' group lines with their own item lines. Every failure is logged per credit, and processing
    ''' continues. Only a cancel or an exception outside the per-credit Try ends the method early.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _vendorCreditList As List(Of VendorCredit))


        ' Holds only the lookup text. The text is the same for each credit, and only the value
        ' bound to @TxnID changes from one credit to the next.
        Dim lSQLstring As String = ""
        ' Shared by the header pass and all four child phases. Each catch block logs it. After a
        ' failure, the log therefore shows the statement most recently assigned here. That
        ' statement can belong to an earlier line, phase or credit when the failure happens before
        ' a new statement is started.
        Dim lSQLInsert As String = ""
        ' Comma-joined column names for an INSERT, for example "TxnID,TimeCreated,Memo". The first
        ' column is appended without a comma, and each later one with a leading comma, so the
        ' first field tested decides how the list starts.
        Dim lSQLFields As String = ""
        ' Placeholders in the same order as lSQLFields, for example "@TxnID,@TimeCreated,@Memo".
        ' Each placeholder is its column name with "@" in front. Each is bound by a parameter
        ' added in the same step that appends it.
        Dim lSQLValues As String = ""
        ' Declared once, outside the loop, so its value carries from one credit to the next. It
        ' holds the boxed result of COUNT(*), which Connector/NET returns as a 64-bit integer. The
        ' initial 0 is what the first credit sees when no lookup is made.
        Dim ldocount As Object = 0

        ' The Finally is empty, so it adds no cleanup. An exception that escapes the inner Try
        ' goes straight to the caller, and later phases do not run. A list that is Nothing makes
        ' the For Each throw here; an empty list runs no phase at all.
        Try
            ' Header pass: one UPDATE or INSERT per credit, in list order.
            For Each vendorCredit As VendorCredit In _vendorCreditList
                ' One Try per credit covers the cancel test, the lookup, every field conversion
                ' and the write. A failed lookup, a date or number that does not parse, or a
                ' statement the server rejects all reach the catch below, and only this credit's
                ' header row is abandoned.
                Try
                    ' Cancellation is checked before anything is written for a credit, so a credit
                    ' is never half-updated by a cancel. Exit Sub also skips every child phase,
                    ' and it passes through the empty Finally below.
                    If gCancel Then
                        ' CancelEvent is raised before leaving, so listeners learn the run
                        ' stopped. Credits after this one get no header row and no child rows.
                        ' gRowsAdded and gRowsUpdated keep the counts reached so far.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Incremented before any database work, so it counts attempts, failed ones
                    ' included. It feeds the overall progress shown next.
                    gRecordSent = gRecordSent + 1

                    ' Cleared before the existence check so that, if the SELECT fails, the error
                    ' log shows no statement text left over from the previous credit.
                    lSQLInsert = ""

                    ' gRecordSent has already been incremented, so the first credit reports 1 of
                    ' gtotalRecord, not 0.
                    RaiseEvent StatusEvent("Sending to database: VendorCredit")
                    ' Worked example: if gRecordSent was 0 on entry and the list holds 40 credits,
                    ' the reports run from (1, gtotalRecord) to (40, gtotalRecord). gRecordSent is
                    ' not reset in this method, so a value left by earlier work carries on.
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                    ' The condition reads as gSupportUserDataField Or (gAppendData = "") Or mRefreshing because =
                    ' binds tighter than Or. VB's Or is not short-circuit, so both operands are
                    ' always evaluated. When the condition is false, no lookup runs. ldocount then
                    ' keeps whatever the previous credit left in it, and that value alone picks
                    ' UPDATE or INSERT below. Before any lookup has run it is 0, which selects
                    ' INSERT.
                    If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then

                        ' COUNT(*) without GROUP BY returns exactly one row. ExecuteScalar
                        ' therefore yields a number, 0 when no row has this TxnID, rather than an
                        ' empty result.
                        lSQLstring =
            "SELECT COUNT(*) FROM vendorcredit WHERE TxnID = @TxnID"


                        ' commandMySQL is a shared field. Each statement in this method replaces
                        ' it with a new command instead of reusing the previous one with its
                        ' parameters.
                        commandMySQL = New MySqlCommand(lSQLstring, oConnMySQL)
                        ' TxnID is passed as a parameter, so quotes in the value cannot change the
                        ' SQL text.
                        commandMySQL.Parameters.AddWithValue("@TxnID", vendorCredit.TxnID)
                        ' The new count replaces whatever the previous credit left in ldocount.
                        ' Two rows with this TxnID give 2, which still takes the UPDATE path.
                        ldocount = commandMySQL.ExecuteScalar
                        ' If ExecuteScalar throws, this Dispose is skipped, and the catch disposes
                        ' the command through the shared field instead.
                        commandMySQL.Dispose()
                    End If

                    ' Option Strict Off lets the Object be compared with > at run time. Any count
                    ' of 1 or more takes the UPDATE path, so several rows with the same TxnID
                    ' would all be updated by the one statement below.
                    If ldocount > 0 Then

                        ' Only non-empty fields enter the SET list, so the UPDATE sets no column
                        ' from a blank field.
                        lSQLInsert = "UPDATE vendorcredit Set "

                        ' The command starts with no text or connection. The SET list is assembled
                        ' first, and the connection and text are attached only at the end of the
                        ' With block.
                        commandMySQL = New MySqlCommand

                        ' Each parameter is added in the same step that appends its placeholder.
                        ' The names in the statement and the bound parameters therefore match one
                        ' to one, whichever fields are present.
                        With commandMySQL
                            .Parameters.Clear()

                            ' On update, an empty source field means "leave the column as it is".
                            ' A value cleared at the source therefore keeps its old text in the
                            ' database; this path never writes NULL or "".
                            If vendorCredit.TimeCreated <> "" Then
                                ' Convert.ToDateTime also follows the current thread culture, so
                                ' the day/month order of ambiguous text depends on the machine's
                                ' settings. Unparseable text throws, and the credit is skipped.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vendorCredit.TimeCreated))
                                ' TimeCreated is the only SET item written without a leading
                                ' comma, and every later item starts with one, giving "Set
                                ' TimeCreated=@TimeCreated,TimeModified=...". When it is empty,
                                ' the leading "," is removed after LSData is added.
                                lSQLInsert = lSQLInsert & "TimeCreated=@TimeCreated"
                            End If

                            ' In Visual Basic a Nothing string compares equal to "". Each test of
                            ' this form therefore skips a field that is Nothing as well as one
                            ' that is empty, and neither case adds a SET item.
                            If vendorCredit.TimeModified <> "" Then
                                ' Convert.ToDateTime parses through DateTime.Parse. Text that
                                ' carries a time-zone offset is shifted to the machine's local
                                ' time before it is bound, so the stored value is local time, not
                                ' the offset given in the text.
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vendorCredit.TimeModified))
                                lSQLInsert = lSQLInsert & ",TimeModified=@TimeModified"
                            End If
                            ' EditSequence is bound as the received text with no parsing, so any
                            ' non-empty value is written unchanged.
                            If vendorCredit.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", vendorCredit.EditSequence)
                                lSQLInsert = lSQLInsert & ",EditSequence=@EditSequence"
                            End If

                            If vendorCredit.TxnNumber <> "" Then
                                ' Integer.Parse accepts only whole numbers within the 32-bit
                                ' range. A value such as "1.0" throws a FormatException, and a
                                ' value above 2147483647 throws an OverflowException.
                                .Parameters.AddWithValue("@TxnNumber", Integer.Parse(vendorCredit.TxnNumber))
                                ' Integer.Parse runs before this append. When it throws, the SET
                                ' list stops short of ",TxnNumber", and the log shows the
                                ' statement only as far as it had been built.
                                lSQLInsert = lSQLInsert & ",TxnNumber=@TxnNumber"
                            End If
                            ' The ListID and FullName of a reference pair are tested separately. A
                            ' credit with a new VendorRef_ListID and an empty VendorRef_FullName
                            ' updates the ListID and leaves the stored FullName as it was.
                            If vendorCredit.VendorRef_ListID <> "" Then
                                .Parameters.AddWithValue("@VendorRef_ListID", vendorCredit.VendorRef_ListID)
                                lSQLInsert = lSQLInsert & ",VendorRef_ListID=@VendorRef_ListID"
                            End If

                            If vendorCredit.VendorRef_FullName <> "" Then
                                .Parameters.AddWithValue("@VendorRef_FullName", vendorCredit.VendorRef_FullName)
                                lSQLInsert = lSQLInsert & ",VendorRef_FullName=@VendorRef_FullName"
                            End If
                            ' APAccountRef follows the same pair rule as VendorRef: each half is
                            ' written only when it has text.
                            If vendorCredit.APAccountRef_ListID <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_ListID", vendorCredit.APAccountRef_ListID)
                                lSQLInsert = lSQLInsert & ",APAccountRef_ListID=@APAccountRef_ListID"
                            End If

                            If vendorCredit.APAccountRef_FullName <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_FullName", vendorCredit.APAccountRef_FullName)
                                lSQLInsert = lSQLInsert & ",APAccountRef_FullName=@APAccountRef_FullName"
                            End If
                            If vendorCredit.IsTaxIncluded <> "" Then
                                ' Convert.ToBoolean accepts only "True" or "False", in any letter
                                ' case and with surrounding spaces. Any other text, "1" included,
                                ' throws a FormatException, and the credit is skipped.
                                .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(vendorCredit.IsTaxIncluded))
                                ' The parsed Boolean is bound, not the source text. "TRUE", "true"
                                ' and " True " therefore all give the same stored value.
                                lSQLInsert = lSQLInsert & ",IsTaxIncluded=@IsTaxIncluded"
                            End If

                            ' The SalesTaxCodeRef pair follows the same rule: each half is written
                            ' only when it has text, so one half can change while the other stays.
                            If vendorCredit.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", vendorCredit.SalesTaxCodeRef_ListID)
                                lSQLInsert = lSQLInsert & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                            End If
                            If vendorCredit.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", vendorCredit.SalesTaxCodeRef_FullName)
                                lSQLInsert = lSQLInsert & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                            End If
                            ' TxnDate goes through the same culture-dependent parse as the two
                            ' time stamps. Any time part in the text stays in the bound DateTime.
                            If vendorCredit.TxnDate <> "" Then
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(vendorCredit.TxnDate))
                                lSQLInsert = lSQLInsert & ",TxnDate=@TxnDate"
                            End If

                            If vendorCredit.CreditAmount <> "" Then
                                ' Convert.ToDecimal parses with the invariant culture, so "12.50"
                                ' is read as 12.50 on any machine. Text that does not parse
                                ' throws, and the whole credit is skipped through the catch below.
                                .Parameters.AddWithValue("@CreditAmount", Convert.ToDecimal(vendorCredit.CreditAmount, Globalization.CultureInfo.InvariantCulture))
                                lSQLInsert = lSQLInsert & ",CreditAmount=@CreditAmount"
                            End If

                            ' The CurrencyRef pair is tested half by half, like the other
                            ' references.
                            If vendorCredit.CurrencyRef_ListID <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_ListID", vendorCredit.CurrencyRef_ListID)
                                lSQLInsert = lSQLInsert & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                            End If

                            If vendorCredit.CurrencyRef_FullName <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_FullName", vendorCredit.CurrencyRef_FullName)
                                lSQLInsert = lSQLInsert & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                            End If

                            If vendorCredit.ExchangeRate <> "" Then
                                ' ExchangeRate is parsed like the other amounts, with a number
                                ' style that allows thousands separators and a sign. "1,000.5"
                                ' becomes 1000.5 and "-0.75" is accepted. "1E3" throws, because
                                ' exponents are not allowed.
                                .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(vendorCredit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                                lSQLInsert = lSQLInsert & ",ExchangeRate=@ExchangeRate"
                            End If

                            If vendorCredit.CreditAmountInHomeCurrency <> "" Then
                                ' Each amount is parsed on its own. No step here compares
                                ' CreditAmountInHomeCurrency with CreditAmount and ExchangeRate,
                                ' so the three columns hold what the source sent.
                                .Parameters.AddWithValue("@CreditAmountInHomeCurrency", Convert.ToDecimal(vendorCredit.CreditAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                lSQLInsert = lSQLInsert & ",CreditAmountInHomeCurrency=@CreditAmountInHomeCurrency"
                            End If

                            ' RefNumber is kept as text, so a value with leading zeros, such as
                            ' "0042", is stored as received.
                            If vendorCredit.RefNumber <> "" Then
                                .Parameters.AddWithValue("@RefNumber", vendorCredit.RefNumber)
                                lSQLInsert = lSQLInsert & ",RefNumber=@RefNumber"
                            End If
                            ' Memo is bound as a parameter. Quotes, semicolons and line breaks in
                            ' it are stored as data and do not alter the statement.
                            If vendorCredit.Memo <> "" Then
                                .Parameters.AddWithValue("@Memo", vendorCredit.Memo)
                                lSQLInsert = lSQLInsert & ",Memo=@Memo"
                            End If

                            ' OpenAmount is parsed like CreditAmount. On this path, an empty value
                            ' leaves the stored amount untouched.
                            If vendorCredit.OpenAmount <> "" Then
                                .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(vendorCredit.OpenAmount, Globalization.CultureInfo.InvariantCulture))
                                lSQLInsert = lSQLInsert & ",OpenAmount=@OpenAmount"
                            End If


                            ' ExternalGUID is bound as the received text. Its format is not
                            ' checked before the write.
                            If vendorCredit.ExternalGUID <> "" Then
                                .Parameters.AddWithValue("@ExternalGUID", vendorCredit.ExternalGUID)
                                lSQLInsert = lSQLInsert & ",ExternalGUID=@ExternalGUID"
                            End If

                            ' LSData is always set to the empty string on update, whatever its
                            ' current value. The INSERT branch never writes this column, so new
                            ' rows get the table default instead. Because this item is
                            ' unconditional, the SET list is never empty, even when every optional
                            ' field is blank.
                            .Parameters.AddWithValue("@LSData", "")
                            lSQLInsert = lSQLInsert & ",LSData=@LSData"
                            ' Worked example: with TimeCreated empty and TimeModified set, the
                            ' text so far is "UPDATE vendorcredit Set
                            ' ,TimeModified=@TimeModified,LSData=@LSData". This Replace turns it
                            ' into "UPDATE vendorcredit Set
                            ' TimeModified=@TimeModified,LSData=@LSData". The match is exact and
                            ' case-sensitive, so the opening text above and this search string
                            ' must change together.
                            lSQLInsert = lSQLInsert.Replace("UPDATE vendorcredit Set ,", "UPDATE vendorcredit Set ")

                            ' UserData is appended after the Replace, when LSData is already in
                            ' the list. Its leading comma therefore always follows an existing
                            ' item.
                            If vendorCredit.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", vendorCredit.UserData)
                                lSQLInsert = lSQLInsert & ",UserData=@UserData"
                            End If


                            ' The WHERE clause is always appended, and it must come after every
                            ' SET item. TxnID is the only filter on this statement. A full
                            ' statement looks like "UPDATE vendorcredit Set
                            ' TimeCreated=@TimeCreated,LSData=@LSData WHERE TxnID=@TxnID".
                            .Parameters.AddWithValue("@TxnID", If(vendorCredit.TxnID, ""))
                            ' Connector/NET binds parameters by name, so adding @TxnID after all
                            ' the SET parameters does no harm. Only the placement of its
                            ' placeholder in the text matters.
                            lSQLInsert = lSQLInsert & " WHERE TxnID=@TxnID"

                            ' This method never opens or closes oConnMySQL. Connector/NET throws
                            ' when a command runs on a closed connection, so the connection must
                            ' already be open on entry.
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            ' The text is attached only now, once the WHERE clause is in place.
                            ' Nothing is sent to the server until ExecuteNonQuery.
                            .CommandText = lSQLInsert
                        End With
                        ' ExecuteNonQuery's affected-row count is not checked. gRowsUpdated grows
                        ' by one even when no row matched the WHERE clause.
                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()
                        GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                    Else

                        ' Both lists are reset for each credit. Without this, the previous
                        ' credit's columns would be carried into the next INSERT.
                        lSQLFields = ""
                        lSQLValues = ""

                        ' Only the opening of the INSERT is set here. The column list, the VALUES
                        ' keyword and the placeholders are joined onto it after every field has
                        ' been tested.
                        lSQLInsert = "INSERT INTO vendorcredit ( "

                        ' A new command for the INSERT. The lookup command, if one ran for this
                        ' credit, was disposed right after its scalar was read.
                        commandMySQL = New MySqlCommand
                        With commandMySQL

                            .Parameters.Clear()
                            ' TxnID is the only column written without a leading comma, so it must
                            ' be non-empty for the column and value lists to start well-formed.
                            ' Every other column is listed only when its source string is
                            ' non-empty. Columns left out receive the table default.
                            If vendorCredit.TxnID <> "" Then
                                ' On insert, TxnID is a stored column. On update it serves only as
                                ' the WHERE key, which is why the UPDATE branch has no SET item
                                ' for it.
                                .Parameters.AddWithValue("@TxnID", vendorCredit.TxnID)
                                lSQLFields = lSQLFields & "TxnID"
                                lSQLValues = lSQLValues & "@TxnID"
                            End If

                            ' Here TimeCreated carries a leading comma, because TxnID opens the
                            ' list. On the UPDATE path, TimeCreated opens the SET list instead.
                            If vendorCredit.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vendorCredit.TimeCreated))
                                lSQLFields = lSQLFields & ",TimeCreated"
                                lSQLValues = lSQLValues & ",@TimeCreated"
                            End If

                            If vendorCredit.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vendorCredit.TimeModified))
                                lSQLFields = lSQLFields & ",TimeModified"
                                lSQLValues = lSQLValues & ",@TimeModified"
                            End If
                            If vendorCredit.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", vendorCredit.EditSequence)
                                lSQLFields = lSQLFields & ",EditSequence"
                                lSQLValues = lSQLValues & ",@EditSequence"
                            End If

                            ' A TxnNumber that does not parse throws before any INSERT is sent. No
                            ' row is created for this credit, and gRowsAdded does not grow.
                            If vendorCredit.TxnNumber <> "" Then
                                .Parameters.AddWithValue("@TxnNumber", Integer.Parse(vendorCredit.TxnNumber))
                                lSQLFields = lSQLFields & ",TxnNumber"
                                lSQLValues = lSQLValues & ",@TxnNumber"
                            End If
                            ' The INSERT tests the same fields in the same order as the UPDATE,
                            ' except that TxnID is added here and LSData is left out. A field
                            ' added to one branch needs the matching entry in the other.
                            If vendorCredit.VendorRef_ListID <> "" Then
                                .Parameters.AddWithValue("@VendorRef_ListID", vendorCredit.VendorRef_ListID)
                                lSQLFields = lSQLFields & ",VendorRef_ListID"
                                lSQLValues = lSQLValues & ",@VendorRef_ListID"
                            End If

                            If vendorCredit.VendorRef_FullName <> "" Then
                                .Parameters.AddWithValue("@VendorRef_FullName", vendorCredit.VendorRef_FullName)
                                lSQLFields = lSQLFields & ",VendorRef_FullName"
                                lSQLValues = lSQLValues & ",@VendorRef_FullName"
                            End If
                            If vendorCredit.APAccountRef_ListID <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_ListID", vendorCredit.APAccountRef_ListID)
                                lSQLFields = lSQLFields & ",APAccountRef_ListID"
                                lSQLValues = lSQLValues & ",@APAccountRef_ListID"
                            End If
                            If vendorCredit.APAccountRef_FullName <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_FullName", vendorCredit.APAccountRef_FullName)
                                lSQLFields = lSQLFields & ",APAccountRef_FullName"
                                lSQLValues = lSQLValues & ",@APAccountRef_FullName"
                            End If

                            ' A value of "False" is non-empty, so the column is written as False.
                            ' Only an empty or Nothing string leaves the column to its default.
                            If vendorCredit.IsTaxIncluded <> "" Then
                                .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(vendorCredit.IsTaxIncluded))
                                lSQLFields = lSQLFields & ",IsTaxIncluded"
                                lSQLValues = lSQLValues & ",@IsTaxIncluded"
                            End If
                            If vendorCredit.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", vendorCredit.SalesTaxCodeRef_ListID)
                                lSQLFields = lSQLFields & ",SalesTaxCodeRef_ListID"
                                lSQLValues = lSQLValues & ",@SalesTaxCodeRef_ListID"
                            End If
                            If vendorCredit.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", vendorCredit.SalesTaxCodeRef_FullName)
                                lSQLFields = lSQLFields & ",SalesTaxCodeRef_FullName"
                                lSQLValues = lSQLValues & ",@SalesTaxCodeRef_FullName"
                            End If
                            If vendorCredit.TxnDate <> "" Then
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(vendorCredit.TxnDate))
                                lSQLFields = lSQLFields & ",TxnDate"
                                lSQLValues = lSQLValues & ",@TxnDate"
                            End If
                            ' Amounts use the invariant culture here as well, so "12.50" gives
                            ' 12.50. "12,50" gives 1250, because the comma is read as a thousands
                            ' separator.
                            If vendorCredit.CreditAmount <> "" Then
                                .Parameters.AddWithValue("@CreditAmount", Convert.ToDecimal(vendorCredit.CreditAmount, Globalization.CultureInfo.InvariantCulture))
                                lSQLFields = lSQLFields & ",CreditAmount"
                                lSQLValues = lSQLValues & ",@CreditAmount"
                            End If

                            If vendorCredit.CurrencyRef_ListID <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_ListID", vendorCredit.CurrencyRef_ListID)
                                lSQLFields = lSQLFields & ",CurrencyRef_ListID"
                                lSQLValues = lSQLValues & ",@CurrencyRef_ListID"
                            End If
                            If vendorCredit.CurrencyRef_FullName <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_FullName", vendorCredit.CurrencyRef_FullName)
                                lSQLFields = lSQLFields & ",CurrencyRef_FullName"
                                lSQLValues = lSQLValues & ",@CurrencyRef_FullName"
                            End If

                            If vendorCredit.ExchangeRate <> "" Then
                                .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(vendorCredit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                                lSQLFields = lSQLFields & ",ExchangeRate"
                                lSQLValues = lSQLValues & ",@ExchangeRate"
                            End If
                            If vendorCredit.CreditAmountInHomeCurrency <> "" Then
                                .Parameters.AddWithValue("@CreditAmountInHomeCurrency", Convert.ToDecimal(vendorCredit.CreditAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                lSQLFields = lSQLFields & ",CreditAmountInHomeCurrency"
                                lSQLValues = lSQLValues & ",@CreditAmountInHomeCurrency"
                            End If

                            If vendorCredit.RefNumber <> "" Then
                                .Parameters.AddWithValue("@RefNumber", vendorCredit.RefNumber)
                                lSQLFields = lSQLFields & ",RefNumber"
                                lSQLValues = lSQLValues & ",@RefNumber"
                            End If
                            If vendorCredit.Memo <> "" Then
                                .Parameters.AddWithValue("@Memo", vendorCredit.Memo)
                                lSQLFields = lSQLFields & ",Memo"
                                lSQLValues = lSQLValues & ",@Memo"
                            End If

                            If vendorCredit.OpenAmount <> "" Then
                                .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(vendorCredit.OpenAmount, Globalization.CultureInfo.InvariantCulture))
                                lSQLFields = lSQLFields & ",OpenAmount"
                                lSQLValues = lSQLValues & ",@OpenAmount"
                            End If

                            If vendorCredit.ExternalGUID <> "" Then
                                .Parameters.AddWithValue("@ExternalGUID", vendorCredit.ExternalGUID)
                                lSQLFields = lSQLFields & ",ExternalGUID"
                                lSQLValues = lSQLValues & ",@ExternalGUID"
                            End If


                            ' UserData is written on insert whenever it has text, whatever
                            ' gSupportUserDataField holds. That flag only takes part in deciding
                            ' whether the lookup runs.
                            If vendorCredit.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", vendorCredit.UserData)
                                lSQLFields = lSQLFields & ",UserData"
                                lSQLValues = lSQLValues & ",@UserData"
                            End If


                            ' Column and value lists are built in lockstep with matching names, so
                            ' their counts always agree. With only TxnID and TimeCreated set, this
                            ' gives "INSERT INTO vendorcredit ( TxnID,TimeCreated ) VALUES (
                            ' @TxnID,@TimeCreated )".
                            lSQLInsert = lSQLInsert & lSQLFields & " ) VALUES ( " _
                                & lSQLValues & " )"

                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = lSQLInsert
                        End With
                        ' The affected-row count returned here is not read. If the server rejects
                        ' the row, the exception skips the counter below and lands in the catch.
                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()
                        ' Counted only after the INSERT returned without an exception. A failed
                        ' insert leaves gRowsAdded unchanged, though gRecordSent has already
                        ' counted the attempt.
                        GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                    End If

                Catch ex As Exception
                    ' Failures are caught per credit, so one bad record is logged and the loop
                    ' goes on with the next one. The logged text contains the statement with
                    ' parameter names such as @Memo, not the values that were bound. The command
                    ' that failed is disposed here, because Dispose is skipped when
                    ' ExecuteNonQuery throws.
                    If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                    ' Worked example: for a credit with TxnID "ABC", the entry starts "Error
                    ' Populating MySQL server db. TxnID:ABC. ", followed by the statement text, a
                    ' space and the exception message.
                    glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & vendorCredit.TxnID & ". " & lSQLInsert & " " & ex.Message, gMyName, False)
                    ' NewError receives the table name and the message but not the TxnID. Only the
                    ' log entry above names the credit.
                    NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                End Try

            Next
        Finally

        End Try


        ' The child phases run only after every header has been attempted, and each phase walks
        ' the full list again. Children are written even for credits whose header insert or update
        ' failed above. A cancel during the header loop ends the method before any child phase
        ' starts.
        If gSupportSubTablesPopulate Then
            ' Each child phase has its own Try with an empty Finally. An exception raised outside
            ' the per-credit Try, such as one from the Else-branch delete, leaves the method at
            ' once, and the later phases do not run.
            Try
                ' The same list is walked again from its start. This method does not change the
                ' list between phases, so credits come in the same order as in the header pass.
                For Each vendorCredit As VendorCredit In _vendorCreditList
                    ' Existing child rows are deleted for every credit. A credit whose list is now
                    ' empty gets only the delete, in the Else branch, so its old linkedtxnret rows
                    ' are removed. This test sits outside the inner Try, so a list that is Nothing
                    ' throws out of the whole method and skips every remaining phase.
                    If vendorCredit.linkedTxnList.Count > 0 Then
                        ' The per-credit Try covers the cancel test, START TRANSACTION, the delete
                        ' and every insert. A failure at any of these steps reaches the rollback
                        ' below.
                        Try
                            ' In the child phases, cancellation is checked only for credits that
                            ' have entries in the list, and only before the delete. A credit's
                            ' delete-and-insert sequence therefore runs to its end once started.
                            If gCancel Then
                                ' START TRANSACTION has not yet been sent for this credit, so
                                ' leaving here leaves no transaction of this method open. Credits
                                ' already committed in this phase keep their rows.
                                RaiseEvent CancelEvent()
                                Exit Sub
                            End If


                            ' The delete runs before any insert for this credit, so rewriting a
                            ' credit replaces its rows rather than adding a second copy. Putting
                            ' it after the inserts would remove the rows just written.
                            ExecMySQLTxnText("START TRANSACTION")
                            ' The delete and each insert for this credit share the transaction
                            ' opened on the previous line. COMMIT is sent only after the last line
                            ' is written.
                            DeleteChildRecordFromDB("linkedtxnret", vendorCredit.TxnID)

                            ' The status text is raised once for each credit that has linked
                            ' entries, and only after the delete. Credits with an empty list raise
                            ' no status in this phase.
                            RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                            ' Progress here is per credit and 1-based, not global. A credit with 3
                            ' linked transactions reports (1,3), (2,3) and (3,3), and the next
                            ' credit starts again at 1.
                            Dim lentity As Int64 = 0
                            ' lcount is read once before the loop. The list is not modified inside
                            ' the loop, so the last report for the credit is (lcount, lcount).
                            Dim lcount As Int64 = vendorCredit.linkedTxnList.Count
                            For Each linkedTxn As LinkedTxn In vendorCredit.linkedTxnList
                                lentity = lentity + 1
                                RaiseEvent RecordEvent(lentity, lcount)

                                ' Reset for every line so each INSERT holds only that line's
                                ' columns.
                                lSQLFields = ""
                                lSQLValues = ""

                                lSQLInsert = "INSERT INTO linkedtxnret ( "

                                commandMySQL = New MySqlCommand
                                With commandMySQL

                                    .Parameters.Clear()
                                    ' TxnID here comes from the linked entry, not from the credit.
                                    ' It is the first column and carries no leading comma, so it
                                    ' must be non-empty for the lists to be well-formed.
                                    If linkedTxn.TxnID <> "" Then
                                        .Parameters.AddWithValue("@TxnID", linkedTxn.TxnID)
                                        lSQLFields = lSQLFields & "TxnID"
                                        lSQLValues = lSQLValues & "@TxnID"
                                    End If

                                    ' TxnType and LinkType are stored as the received text, with
                                    ' no check against a set of values.
                                    If linkedTxn.TxnType <> "" Then
                                        .Parameters.AddWithValue("@TxnType", linkedTxn.TxnType)
                                        lSQLFields = lSQLFields & ",TxnType"
                                        lSQLValues = lSQLValues & ",@TxnType"
                                    End If

                                    ' A linked entry's TxnDate uses the same culture-dependent
                                    ' date parse as the header. Text that does not parse ends this
                                    ' credit's linked rows through the catch.
                                    If linkedTxn.TxnDate <> "" Then
                                        .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedTxn.TxnDate))
                                        lSQLFields = lSQLFields & ",TxnDate"
                                        lSQLValues = lSQLValues & ",@TxnDate"
                                    End If
                                    If linkedTxn.RefNumber <> "" Then
                                        .Parameters.AddWithValue("@RefNumber", linkedTxn.RefNumber)
                                        lSQLFields = lSQLFields & ",RefNumber"
                                        lSQLValues = lSQLValues & ",@RefNumber"
                                    End If

                                    If linkedTxn.LinkType <> "" Then
                                        .Parameters.AddWithValue("@LinkType", linkedTxn.LinkType)
                                        lSQLFields = lSQLFields & ",LinkType"
                                        lSQLValues = lSQLValues & ",@LinkType"
                                    End If

                                    ' Worked example: "-25.00" gives -25.00. "25,00" gives 2500,
                                    ' because the invariant culture reads the comma as a thousands
                                    ' separator.
                                    If linkedTxn.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                        lSQLFields = lSQLFields & ",Amount"
                                        lSQLValues = lSQLValues & ",@Amount"
                                    End If
                                    ' PARENT_IDKEY is written only when non-empty. The row is
                                    ' inserted either way.
                                    If linkedTxn.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", linkedTxn.PARENT_IDKEY)
                                        lSQLFields = lSQLFields & ",PARENT_IDKEY"
                                        lSQLValues = lSQLValues & ",@PARENT_IDKEY"
                                    End If
                                    ' -1 marks "no sequence number", so 0 and every positive value
                                    ' are written. The number is bound as text, for example 3 is
                                    ' sent as "3", and MySQL converts it to the column's type.
                                    If linkedTxn.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", linkedTxn.SeqNum.ToString)
                                        lSQLFields = lSQLFields & ",SeqNum"
                                        lSQLValues = lSQLValues & ",@SeqNum"
                                    End If

                                    ' Worked example: an entry with only TxnID, TxnType and Amount
                                    ' set gives "INSERT INTO linkedtxnret ( TxnID,TxnType,Amount )
                                    ' VALUES ( @TxnID,@TxnType,@Amount )".
                                    lSQLInsert = lSQLInsert & lSQLFields & " ) VALUES ( " _
                                        & lSQLValues & " )"

                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = lSQLInsert
                                End With
                                ' Each linked row is its own round trip. A credit with 5 entries
                                ' sends START TRANSACTION, the delete, 5 inserts and COMMIT, 8
                                ' statements in all.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next
                            ' Reached only when every line succeeded. The delete and all of this
                            ' credit's inserts then become visible together.
                            ExecMySQLTxnText("COMMIT")
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' RollbackMySQLTxn is called even when the failure came from START
                            ' TRANSACTION or the delete, before any insert ran.
                            RollbackMySQLTxn()
                            ' One Try covers the delete and the whole inner loop, in one
                            ' transaction. A failing line stops the rest of this credit's lines,
                            ' and the delete and the lines inserted before it are rolled back. The
                            ' next credit is still processed.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & vendorCredit.TxnID & ". " & lSQLInsert & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' This delete runs outside the inner Try and outside any transaction this
                        ' method opened. If it throws, no catch here handles it, so the remaining
                        ' credits and all later phases are skipped.
                        DeleteChildRecordFromDB("linkedtxnret", vendorCredit.TxnID)
                    End If

                Next
            Finally

            End Try
            ' The expense phase follows the same delete-then-insert pattern as linked
            ' transactions. A credit with no expense lines gets only the delete, and a failing
            ' line stops the rest of that credit's lines.
            Try
                ' Expense lines start only after the linked-transaction phase has finished with
                ' every credit in the list.
                For Each vendorCredit As VendorCredit In _vendorCreditList
                    ' A Nothing expense list throws here, outside the per-credit Try, and ends the
                    ' method, as in the linked phase.
                    If vendorCredit.expenseLineRetList.Count > 0 Then
                        Try
                            ' Checked before START TRANSACTION, so a cancel here leaves no
                            ' transaction of this method open. Expense rows of earlier credits
                            ' stay committed.
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                Exit Sub
                            End If


                            ' Keyed by the credit's TxnID and run before the inserts, so the
                            ' expense lines are replaced, not added to.
                            ExecMySQLTxnText("START TRANSACTION")
                            DeleteChildRecordFromDB("expenselineret", vendorCredit.TxnID)

                            ' Raised once for each credit that has expense lines, after its
                            ' delete.
                            RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                            Dim lentity As Int64 = 0
                            Dim lcount As Int64 = vendorCredit.expenseLineRetList.Count
                            ' Expense lines are written in list order. SeqNum, when set, is stored
                            ' as given and is not recomputed from this position.
                            For Each expenseLineRet As ExpenseLineRet In vendorCredit.expenseLineRetList
                                lentity = lentity + 1
                                RaiseEvent RecordEvent(lentity, lcount)

                                lSQLFields = ""
                                lSQLValues = ""

                                lSQLInsert = "INSERT INTO expenselineret ( "

                                commandMySQL = New MySqlCommand
                                With commandMySQL

                                    .Parameters.Clear()
                                    ' TxnLineID is the first column and has no leading comma, so
                                    ' the column list is well-formed only when it is non-empty.
                                    If expenseLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", expenseLineRet.TxnLineID)
                                        lSQLFields = lSQLFields & "TxnLineID"
                                        lSQLValues = lSQLValues & "@TxnLineID"
                                    End If

                                    ' AccountRef is a ListID/FullName pair, and each half is
                                    ' written only when it has text. A line with neither half
                                    ' still gets a row.
                                    If expenseLineRet.AccountRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@AccountRef_ListID", expenseLineRet.AccountRef_ListID)
                                        lSQLFields = lSQLFields & ",AccountRef_ListID"
                                        lSQLValues = lSQLValues & ",@AccountRef_ListID"
                                    End If
                                    If expenseLineRet.AccountRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@AccountRef_FullName", expenseLineRet.AccountRef_FullName)
                                        lSQLFields = lSQLFields & ",AccountRef_FullName"
                                        lSQLValues = lSQLValues & ",@AccountRef_FullName"
                                    End If
                                    If expenseLineRet.Amount <> "" Then
                                        ' The invariant culture reads "80.10" as 80.10 on any
                                        ' machine. Text that does not parse rolls back this
                                        ' credit's expense lines together with the delete.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(expenseLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        lSQLFields = lSQLFields & ",Amount"
                                        lSQLValues = lSQLValues & ",@Amount"
                                    End If

                                    If expenseLineRet.Memo <> "" Then
                                        .Parameters.AddWithValue("@Memo", expenseLineRet.Memo)
                                        lSQLFields = lSQLFields & ",Memo"
                                        lSQLValues = lSQLValues & ",@Memo"
                                    End If

                                    ' CustomerRef, ClassRef, SalesTaxCodeRef and SalesRepRef
                                    ' arrive as ListID/FullName pairs, and each half is tested on
                                    ' its own.
                                    If expenseLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", expenseLineRet.CustomerRef_ListID)
                                        lSQLFields = lSQLFields & ",CustomerRef_ListID"
                                        lSQLValues = lSQLValues & ",@CustomerRef_ListID"
                                    End If
                                    If expenseLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", expenseLineRet.CustomerRef_FullName)
                                        lSQLFields = lSQLFields & ",CustomerRef_FullName"
                                        lSQLValues = lSQLValues & ",@CustomerRef_FullName"
                                    End If
                                    If expenseLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", expenseLineRet.ClassRef_ListID)
                                        lSQLFields = lSQLFields & ",ClassRef_ListID"
                                        lSQLValues = lSQLValues & ",@ClassRef_ListID"
                                    End If
                                    If expenseLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", expenseLineRet.ClassRef_FullName)
                                        lSQLFields = lSQLFields & ",ClassRef_FullName"
                                        lSQLValues = lSQLValues & ",@ClassRef_FullName"
                                    End If
                                    If expenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", expenseLineRet.SalesTaxCodeRef_ListID)
                                        lSQLFields = lSQLFields & ",SalesTaxCodeRef_ListID"
                                        lSQLValues = lSQLValues & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If expenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", expenseLineRet.SalesTaxCodeRef_FullName)
                                        lSQLFields = lSQLFields & ",SalesTaxCodeRef_FullName"
                                        lSQLValues = lSQLValues & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    ' BillableStatus is stored as the received text, with no check
                                    ' against a set of values.
                                    If expenseLineRet.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", expenseLineRet.BillableStatus)
                                        lSQLFields = lSQLFields & ",BillableStatus"
                                        lSQLValues = lSQLValues & ",@BillableStatus"
                                    End If
                                    If expenseLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", expenseLineRet.SalesRepRef_ListID)
                                        lSQLFields = lSQLFields & ",SalesRepRef_ListID"
                                        lSQLValues = lSQLValues & ",@SalesRepRef_ListID"
                                    End If
                                    If expenseLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", expenseLineRet.SalesRepRef_FullName)
                                        lSQLFields = lSQLFields & ",SalesRepRef_FullName"
                                        lSQLValues = lSQLValues & ",@SalesRepRef_FullName"
                                    End If
                                    ' Each of the fifteen custom fields is written only when
                                    ' non-empty, so a blank custom field takes the table default
                                    ' on insert.
                                    If expenseLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", expenseLineRet.CustomField1)
                                        lSQLFields = lSQLFields & ",CustomField1"
                                        lSQLValues = lSQLValues & ",@CustomField1"
                                    End If
                                    ' A custom field holding only spaces is not equal to "", so it
                                    ' is written as it is. Only an empty or Nothing value is left
                                    ' out.
                                    If expenseLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", expenseLineRet.CustomField2)
                                        lSQLFields = lSQLFields & ",CustomField2"
                                        lSQLValues = lSQLValues & ",@CustomField2"
                                    End If
                                    If expenseLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", expenseLineRet.CustomField3)
                                        lSQLFields = lSQLFields & ",CustomField3"
                                        lSQLValues = lSQLValues & ",@CustomField3"
                                    End If
                                    If expenseLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", expenseLineRet.CustomField4)
                                        lSQLFields = lSQLFields & ",CustomField4"
                                        lSQLValues = lSQLValues & ",@CustomField4"
                                    End If
                                    If expenseLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", expenseLineRet.CustomField5)
                                        lSQLFields = lSQLFields & ",CustomField5"
                                        lSQLValues = lSQLValues & ",@CustomField5"
                                    End If
                                    If expenseLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", expenseLineRet.CustomField6)
                                        lSQLFields = lSQLFields & ",CustomField6"
                                        lSQLValues = lSQLValues & ",@CustomField6"
                                    End If
                                    If expenseLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", expenseLineRet.CustomField7)
                                        lSQLFields = lSQLFields & ",CustomField7"
                                        lSQLValues = lSQLValues & ",@CustomField7"
                                    End If
                                    If expenseLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", expenseLineRet.CustomField8)
                                        lSQLFields = lSQLFields & ",CustomField8"
                                        lSQLValues = lSQLValues & ",@CustomField8"
                                    End If
                                    If expenseLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", expenseLineRet.CustomField9)
                                        lSQLFields = lSQLFields & ",CustomField9"
                                        lSQLValues = lSQLValues & ",@CustomField9"
                                    End If
                                    If expenseLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", expenseLineRet.CustomField10)
                                        lSQLFields = lSQLFields & ",CustomField10"
                                        lSQLValues = lSQLValues & ",@CustomField10"
                                    End If
                                    If expenseLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", expenseLineRet.CustomField11)
                                        lSQLFields = lSQLFields & ",CustomField11"
                                        lSQLValues = lSQLValues & ",@CustomField11"
                                    End If
                                    If expenseLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", expenseLineRet.CustomField12)
                                        lSQLFields = lSQLFields & ",CustomField12"
                                        lSQLValues = lSQLValues & ",@CustomField12"
                                    End If
                                    If expenseLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", expenseLineRet.CustomField13)
                                        lSQLFields = lSQLFields & ",CustomField13"
                                        lSQLValues = lSQLValues & ",@CustomField13"
                                    End If
                                    If expenseLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", expenseLineRet.CustomField14)
                                        lSQLFields = lSQLFields & ",CustomField14"
                                        lSQLValues = lSQLValues & ",@CustomField14"
                                    End If
                                    If expenseLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", expenseLineRet.CustomField15)
                                        lSQLFields = lSQLFields & ",CustomField15"
                                        lSQLValues = lSQLValues & ",@CustomField15"
                                    End If
                                    ' PARENT_IDKEY is bound as the received text and written only
                                    ' when it has text. The row is inserted either way.
                                    If expenseLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", expenseLineRet.PARENT_IDKEY)
                                        lSQLFields = lSQLFields & ",PARENT_IDKEY"
                                        lSQLValues = lSQLValues & ",@PARENT_IDKEY"
                                    End If
                                    ' -1 marks an absent sequence number, and 0 is written as "0".
                                    If expenseLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", expenseLineRet.SeqNum.ToString)
                                        lSQLFields = lSQLFields & ",SeqNum"
                                        lSQLValues = lSQLValues & ",@SeqNum"
                                    End If

                                    ' Worked example: a line with TxnLineID, Amount and a SeqNum
                                    ' of 0 gives "INSERT INTO expenselineret (
                                    ' TxnLineID,Amount,SeqNum ) VALUES (
                                    ' @TxnLineID,@Amount,@SeqNum )", with @SeqNum bound as "0".
                                    lSQLInsert = lSQLInsert & lSQLFields & " ) VALUES ( " _
                                        & lSQLValues & " )"

                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = lSQLInsert
                                End With
                                ' One INSERT per expense line, inside the credit's transaction.
                                ' The returned row count is not read.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next
                            ' Commits the delete and all of this credit's expense lines together.
                            ' It is reached only if no line threw.
                            ExecMySQLTxnText("COMMIT")
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            RollbackMySQLTxn()
                            ' If START TRANSACTION or the delete fails, lSQLInsert still holds the
                            ' statement built for an earlier line or credit, and that text is what
                            ' this entry shows.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & vendorCredit.TxnID & ". " & lSQLInsert & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' A standalone delete, outside the inner Try and outside any transaction.
                        ' If it throws, the item and group phases do not run.
                        DeleteChildRecordFromDB("expenselineret", vendorCredit.TxnID)
                    End If

                Next
            Finally

            End Try
            ' The item-line phase uses the same rules as the expense phase: only the delete when
            ' the list is empty, and the first failure ends that credit's remaining lines.
            Try
                ' The item-line phase begins only after expense lines have been handled for every
                ' credit.
                For Each vendorCredit As VendorCredit In _vendorCreditList
                    ' A Nothing item list throws here, outside the per-credit Try, and ends the
                    ' method.
                    If vendorCredit.itemLineRetList.Count > 0 Then
                        Try
                            ' Checked before START TRANSACTION, as in the earlier phases, so a
                            ' cancel leaves no transaction of this method open.
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                Exit Sub
                            End If


                            ' This phase finishes writing itemlineret for every credit before the
                            ' group phase starts. The group phase then deletes and inserts further
                            ' itemlineret rows under group TxnLineIDs. Moving the group phase
                            ' ahead of this one changes which delete runs last against the table.
                            ExecMySQLTxnText("START TRANSACTION")
                            DeleteChildRecordFromDB("itemlineret", vendorCredit.TxnID)

                            RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                            Dim lentity As Int64 = 0
                            ' lcount counts only the credit's direct item lines. Item lines inside
                            ' groups are written in the group phase and are not part of this
                            ' count.
                            Dim lcount As Int64 = vendorCredit.itemLineRetList.Count
                            For Each itemLineRet As ItemLineRet In vendorCredit.itemLineRetList
                                lentity = lentity + 1
                                RaiseEvent RecordEvent(lentity, lcount)

                                lSQLFields = ""
                                lSQLValues = ""

                                lSQLInsert = "INSERT INTO itemlineret ( "

                                commandMySQL = New MySqlCommand
                                With commandMySQL

                                    .Parameters.Clear()
                                    ' TxnLineID is the first column and has no leading comma, so
                                    ' it must be non-empty for the INSERT to be well-formed.
                                    If itemLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", itemLineRet.TxnLineID)
                                        lSQLFields = lSQLFields & "TxnLineID"
                                        lSQLValues = lSQLValues & "@TxnLineID"
                                    End If

                                    ' ItemRef, SalesRepRef, InvSiteRef and InvSiteLocRef are each
                                    ' a ListID/FullName pair, and each half is written only when
                                    ' it has text.
                                    If itemLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", itemLineRet.ItemRef_ListID)
                                        lSQLFields = lSQLFields & ",ItemRef_ListID"
                                        lSQLValues = lSQLValues & ",@ItemRef_ListID"
                                    End If
                                    If itemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itemLineRet.ItemRef_FullName)
                                        lSQLFields = lSQLFields & ",ItemRef_FullName"
                                        lSQLValues = lSQLValues & ",@ItemRef_FullName"
                                    End If
                                    If itemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineRet.SalesRepRef_ListID)
                                        lSQLFields = lSQLFields & ",SalesRepRef_ListID"
                                        lSQLValues = lSQLValues & ",@SalesRepRef_ListID"
                                    End If
                                    If itemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineRet.SalesRepRef_FullName)
                                        lSQLFields = lSQLFields & ",SalesRepRef_FullName"
                                        lSQLValues = lSQLValues & ",@SalesRepRef_FullName"
                                    End If
                                    If itemLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineRet.InvSiteRef_ListID)
                                        lSQLFields = lSQLFields & ",InvSiteRef_ListID"
                                        lSQLValues = lSQLValues & ",@InvSiteRef_ListID"
                                    End If
                                    If itemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineRet.InvSiteRef_FullName)
                                        lSQLFields = lSQLFields & ",InvSiteRef_FullName"
                                        lSQLValues = lSQLValues & ",@InvSiteRef_FullName"
                                    End If
                                    If itemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineRet.InvSiteLocRef_ListID)
                                        lSQLFields = lSQLFields & ",InvSiteLocRef_ListID"
                                        lSQLValues = lSQLValues & ",@InvSiteLocRef_ListID"
                                    End If
                                    If itemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineRet.InvSiteLocRef_FullName)
                                        lSQLFields = lSQLFields & ",InvSiteLocRef_FullName"
                                        lSQLValues = lSQLValues & ",@InvSiteLocRef_FullName"
                                    End If
                                    ' SerialNumber and LotNumber are stored as text, so values
                                    ' with leading zeros or letters are kept as received.
                                    If itemLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", itemLineRet.SerialNumber)
                                        lSQLFields = lSQLFields & ",SerialNumber"
                                        lSQLValues = lSQLValues & ",@SerialNumber"
                                    End If
                                    If itemLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", itemLineRet.LotNumber)
                                        lSQLFields = lSQLFields & ",LotNumber"
                                        lSQLValues = lSQLValues & ",@LotNumber"
                                    End If
                                    If itemLineRet.Desc <> "" Then
                                        ' The Desc property is written to a column named
                                        ' Description. DESC is a reserved word in MySQL, so the
                                        ' column name here does not follow the property name. Keep
                                        ' the parameter and column named Description.
                                        .Parameters.AddWithValue("@Description", itemLineRet.Desc)
                                        lSQLFields = lSQLFields & ",Description"
                                        lSQLValues = lSQLValues & ",@Description"
                                    End If
                                    ' Quantity is parsed as a decimal, so a fractional value such
                                    ' as "2.5" is kept. "1E2" throws, because exponents are not
                                    ' accepted.
                                    If itemLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        lSQLFields = lSQLFields & ",Quantity"
                                        lSQLValues = lSQLValues & ",@Quantity"
                                    End If
                                    If itemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itemLineRet.UnitOfMeasure)
                                        lSQLFields = lSQLFields & ",UnitOfMeasure"
                                        lSQLValues = lSQLValues & ",@UnitOfMeasure"
                                    End If
                                    ' Cost and Amount are parsed separately. Amount is not
                                    ' computed here from Quantity and Cost, so a line stores what
                                    ' the source sent.
                                    If itemLineRet.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineRet.Cost, Globalization.CultureInfo.InvariantCulture))
                                        lSQLFields = lSQLFields & ",Cost"
                                        lSQLValues = lSQLValues & ",@Cost"
                                    End If
                                    If itemLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        lSQLFields = lSQLFields & ",Amount"
                                        lSQLValues = lSQLValues & ",@Amount"
                                    End If
                                    If itemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", itemLineRet.CustomerRef_ListID)
                                        lSQLFields = lSQLFields & ",CustomerRef_ListID"
                                        lSQLValues = lSQLValues & ",@CustomerRef_ListID"
                                    End If
                                    If itemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", itemLineRet.CustomerRef_FullName)
                                        lSQLFields = lSQLFields & ",CustomerRef_FullName"
                                        lSQLValues = lSQLValues & ",@CustomerRef_FullName"
                                    End If
                                    If itemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", itemLineRet.ClassRef_ListID)
                                        lSQLFields = lSQLFields & ",ClassRef_ListID"
                                        lSQLValues = lSQLValues & ",@ClassRef_ListID"
                                    End If
                                    If itemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", itemLineRet.ClassRef_FullName)
                                        lSQLFields = lSQLFields & ",ClassRef_FullName"
                                        lSQLValues = lSQLValues & ",@ClassRef_FullName"
                                    End If
                                    If itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineRet.SalesTaxCodeRef_ListID)
                                        lSQLFields = lSQLFields & ",SalesTaxCodeRef_ListID"
                                        lSQLValues = lSQLValues & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineRet.SalesTaxCodeRef_FullName)
                                        lSQLFields = lSQLFields & ",SalesTaxCodeRef_FullName"
                                        lSQLValues = lSQLValues & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If itemLineRet.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", itemLineRet.BillableStatus)
                                        lSQLFields = lSQLFields & ",BillableStatus"
                                        lSQLValues = lSQLValues & ",@BillableStatus"
                                    End If
                                    ' LinkedTxnID and LinkedTxnLineID are written as received. No
                                    ' lookup here checks that the referenced transaction exists.
                                    If itemLineRet.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", itemLineRet.LinkedTxnID)
                                        lSQLFields = lSQLFields & ",LinkedTxnID"
                                        lSQLValues = lSQLValues & ",@LinkedTxnID"
                                    End If
                                    If itemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", itemLineRet.LinkedTxnLineID)
                                        lSQLFields = lSQLFields & ",LinkedTxnLineID"
                                        lSQLValues = lSQLValues & ",@LinkedTxnLineID"
                                    End If
                                    ' The fifteen custom fields follow the same rule as on expense
                                    ' lines: each is written only when it has text.
                                    If itemLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", itemLineRet.CustomField1)
                                        lSQLFields = lSQLFields & ",CustomField1"
                                        lSQLValues = lSQLValues & ",@CustomField1"
                                    End If
                                    If itemLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", itemLineRet.CustomField2)
                                        lSQLFields = lSQLFields & ",CustomField2"
                                        lSQLValues = lSQLValues & ",@CustomField2"
                                    End If
                                    If itemLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", itemLineRet.CustomField3)
                                        lSQLFields = lSQLFields & ",CustomField3"
                                        lSQLValues = lSQLValues & ",@CustomField3"
                                    End If
                                    If itemLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", itemLineRet.CustomField4)
                                        lSQLFields = lSQLFields & ",CustomField4"
                                        lSQLValues = lSQLValues & ",@CustomField4"
                                    End If

                                    If itemLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", itemLineRet.CustomField5)
                                        lSQLFields = lSQLFields & ",CustomField5"
                                        lSQLValues = lSQLValues & ",@CustomField5"
                                    End If
                                    If itemLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", itemLineRet.CustomField6)
                                        lSQLFields = lSQLFields & ",CustomField6"
                                        lSQLValues = lSQLValues & ",@CustomField6"
                                    End If
                                    If itemLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", itemLineRet.CustomField7)
                                        lSQLFields = lSQLFields & ",CustomField7"
                                        lSQLValues = lSQLValues & ",@CustomField7"
                                    End If
                                    If itemLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", itemLineRet.CustomField8)
                                        lSQLFields = lSQLFields & ",CustomField8"
                                        lSQLValues = lSQLValues & ",@CustomField8"
                                    End If
                                    If itemLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", itemLineRet.CustomField9)
                                        lSQLFields = lSQLFields & ",CustomField9"
                                        lSQLValues = lSQLValues & ",@CustomField9"
                                    End If
                                    If itemLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", itemLineRet.CustomField10)
                                        lSQLFields = lSQLFields & ",CustomField10"
                                        lSQLValues = lSQLValues & ",@CustomField10"
                                    End If
                                    If itemLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", itemLineRet.CustomField11)
                                        lSQLFields = lSQLFields & ",CustomField11"
                                        lSQLValues = lSQLValues & ",@CustomField11"
                                    End If
                                    If itemLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", itemLineRet.CustomField12)
                                        lSQLFields = lSQLFields & ",CustomField12"
                                        lSQLValues = lSQLValues & ",@CustomField12"
                                    End If
                                    If itemLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", itemLineRet.CustomField13)
                                        lSQLFields = lSQLFields & ",CustomField13"
                                        lSQLValues = lSQLValues & ",@CustomField13"
                                    End If
                                    If itemLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", itemLineRet.CustomField14)
                                        lSQLFields = lSQLFields & ",CustomField14"
                                        lSQLValues = lSQLValues & ",@CustomField14"
                                    End If
                                    If itemLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", itemLineRet.CustomField15)
                                        lSQLFields = lSQLFields & ",CustomField15"
                                        lSQLValues = lSQLValues & ",@CustomField15"
                                    End If
                                    ' PARENT_IDKEY is written only when it has text. The row is
                                    ' inserted either way.
                                    If itemLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", itemLineRet.PARENT_IDKEY)
                                        lSQLFields = lSQLFields & ",PARENT_IDKEY"
                                        lSQLValues = lSQLValues & ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written only when non-empty. This phase
                                    ' and the group phase both insert into itemlineret, and this
                                    ' column is what sets the two kinds of row apart.
                                    If itemLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineRet.GroupPARENT_IDKEY)
                                        lSQLFields = lSQLFields & ",GroupPARENT_IDKEY"
                                        lSQLValues = lSQLValues & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' -1 means no sequence number. 0 and positive values are bound
                                    ' as text, so 4 is sent as "4".
                                    If itemLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", itemLineRet.SeqNum.ToString)
                                        lSQLFields = lSQLFields & ",SeqNum"
                                        lSQLValues = lSQLValues & ",@SeqNum"
                                    End If


                                    ' Worked example: a line with TxnLineID, ItemRef_ListID and a
                                    ' Quantity of "2.5" gives "INSERT INTO itemlineret (
                                    ' TxnLineID,ItemRef_ListID,Quantity ) VALUES (
                                    ' @TxnLineID,@ItemRef_ListID,@Quantity )", with @Quantity
                                    ' bound as the decimal 2.5.
                                    lSQLInsert = lSQLInsert & lSQLFields & " ) VALUES ( " _
                                        & lSQLValues & " )"

                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = lSQLInsert
                                End With
                                ' Each direct item line is one INSERT inside the credit's
                                ' transaction. A failure here rolls back the delete and the lines
                                ' already inserted for this credit.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next
                            ' Commits the delete and the credit's direct item lines together.
                            ExecMySQLTxnText("COMMIT")
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            RollbackMySQLTxn()
                            ' The logged statement is the one built last. When START TRANSACTION
                            ' or the delete failed, that statement belongs to an earlier line or
                            ' credit.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & vendorCredit.TxnID & ". " & lSQLInsert & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' A standalone delete keyed by the credit's TxnID, outside the inner Try
                        ' and outside any transaction. If it throws, the group phase does not run.
                        DeleteChildRecordFromDB("itemlineret", vendorCredit.TxnID)
                    End If

                Next
            Finally

            End Try
            ' The group phase runs last. For each group line it inserts the group row, deletes the
            ' item lines filed under that group's TxnLineID, and then inserts the group's own item
            ' lines.
            Try
                ' The group phase walks the list once more, after all direct item lines have been
                ' written.
                For Each vendorCredit As VendorCredit In _vendorCreditList
                    ' A Nothing group list throws here, outside the per-credit Try, and ends the
                    ' method.
                    If vendorCredit.itemGroupLineRetList.Count > 0 Then
                        Try
                            ' Checked once per credit, before START TRANSACTION. Once a credit's
                            ' groups begin, no further cancel test runs until the next credit that
                            ' has group lines.
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                Exit Sub
                            End If


                            ' Runs once per credit, before any of its group rows are written. A
                            ' credit with no group line gets the same delete in the Else branch.
                            ExecMySQLTxnText("START TRANSACTION")
                            DeleteChildRecordFromDB("itemgrouplineret", vendorCredit.TxnID)

                            ' Raised once for each credit that has group lines, after the
                            ' itemgrouplineret delete.
                            RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                            Dim lentity As Int64 = 0
                            Dim lcount As Int64 = vendorCredit.itemGroupLineRetList.Count
                            ' RecordEvent counts group lines only. The item lines inside each
                            ' group are written without a progress report of their own.
                            For Each itemGroupLineRet As ItemGroupLineRet In vendorCredit.itemGroupLineRetList
                                lentity = lentity + 1
                                RaiseEvent RecordEvent(lentity, lcount)

                                lSQLFields = ""
                                lSQLValues = ""

                                lSQLInsert = "INSERT INTO itemgrouplineret ( "

                                commandMySQL = New MySqlCommand
                                With commandMySQL

                                    .Parameters.Clear()
                                    ' TxnLineID is the first column and has no leading comma. It
                                    ' must be non-empty here, and also for the delete below, which
                                    ' uses it as its key.
                                    If itemGroupLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", itemGroupLineRet.TxnLineID)
                                        lSQLFields = lSQLFields & "TxnLineID"
                                        lSQLValues = lSQLValues & "@TxnLineID"
                                    End If

                                    ' ItemRef and ItemGroupRef are separate ListID/FullName pairs
                                    ' on a group row, and each half is written only when it has
                                    ' text.
                                    If itemGroupLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", itemGroupLineRet.ItemRef_ListID)
                                        lSQLFields = lSQLFields & ",ItemRef_ListID"
                                        lSQLValues = lSQLValues & ",@ItemRef_ListID"
                                    End If
                                    If itemGroupLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itemGroupLineRet.ItemRef_FullName)
                                        lSQLFields = lSQLFields & ",ItemRef_FullName"
                                        lSQLValues = lSQLValues & ",@ItemRef_FullName"
                                    End If
                                    If itemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemGroupRef_ListID", itemGroupLineRet.ItemGroupRef_ListID)
                                        lSQLFields = lSQLFields & ",ItemGroupRef_ListID"
                                        lSQLValues = lSQLValues & ",@ItemGroupRef_ListID"
                                    End If
                                    If itemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemGroupRef_FullName", itemGroupLineRet.ItemGroupRef_FullName)
                                        lSQLFields = lSQLFields & ",ItemGroupRef_FullName"
                                        lSQLValues = lSQLValues & ",@ItemGroupRef_FullName"
                                    End If
                                    ' Desc is written to the Description column, as on item lines.
                                    If itemGroupLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", itemGroupLineRet.Desc)
                                        lSQLFields = lSQLFields & ",Description"
                                        lSQLValues = lSQLValues & ",@Description"
                                    End If
                                    ' The group quantity is parsed with the invariant culture,
                                    ' like the item quantities.
                                    If itemGroupLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemGroupLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        lSQLFields = lSQLFields & ",Quantity"
                                        lSQLValues = lSQLValues & ",@Quantity"
                                    End If
                                    If itemGroupLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itemGroupLineRet.UnitOfMeasure)
                                        lSQLFields = lSQLFields & ",UnitOfMeasure"
                                        lSQLValues = lSQLValues & ",@UnitOfMeasure"
                                    End If
                                    ' TotalAmount is parsed like the other amounts. It is not
                                    ' derived here from the group's item lines.
                                    If itemGroupLineRet.TotalAmount <> "" Then
                                        .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemGroupLineRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                        lSQLFields = lSQLFields & ",TotalAmount"
                                        lSQLValues = lSQLValues & ",@TotalAmount"
                                    End If
                                    ' Custom fields on group rows follow the same rule as on item
                                    ' and expense lines: each is written only when it has text.
                                    If itemGroupLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", itemGroupLineRet.CustomField1)
                                        lSQLFields = lSQLFields & ",CustomField1"
                                        lSQLValues = lSQLValues & ",@CustomField1"
                                    End If
                                    If itemGroupLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", itemGroupLineRet.CustomField2)
                                        lSQLFields = lSQLFields & ",CustomField2"
                                        lSQLValues = lSQLValues & ",@CustomField2"
                                    End If
                                    If itemGroupLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", itemGroupLineRet.CustomField3)
                                        lSQLFields = lSQLFields & ",CustomField3"
                                        lSQLValues = lSQLValues & ",@CustomField3"
                                    End If
                                    If itemGroupLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", itemGroupLineRet.CustomField4)
                                        lSQLFields = lSQLFields & ",CustomField4"
                                        lSQLValues = lSQLValues & ",@CustomField4"
                                    End If

                                    If itemGroupLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", itemGroupLineRet.CustomField5)
                                        lSQLFields = lSQLFields & ",CustomField5"
                                        lSQLValues = lSQLValues & ",@CustomField5"
                                    End If
                                    If itemGroupLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", itemGroupLineRet.CustomField6)
                                        lSQLFields = lSQLFields & ",CustomField6"
                                        lSQLValues = lSQLValues & ",@CustomField6"
                                    End If
                                    If itemGroupLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", itemGroupLineRet.CustomField7)
                                        lSQLFields = lSQLFields & ",CustomField7"
                                        lSQLValues = lSQLValues & ",@CustomField7"
                                    End If
                                    If itemGroupLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", itemGroupLineRet.CustomField8)
                                        lSQLFields = lSQLFields & ",CustomField8"
                                        lSQLValues = lSQLValues & ",@CustomField8"
                                    End If
                                    If itemGroupLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", itemGroupLineRet.CustomField9)
                                        lSQLFields = lSQLFields & ",CustomField9"
                                        lSQLValues = lSQLValues & ",@CustomField9"
                                    End If
                                    If itemGroupLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", itemGroupLineRet.CustomField10)
                                        lSQLFields = lSQLFields & ",CustomField10"
                                        lSQLValues = lSQLValues & ",@CustomField10"
                                    End If
                                    If itemGroupLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", itemGroupLineRet.CustomField11)
                                        lSQLFields = lSQLFields & ",CustomField11"
                                        lSQLValues = lSQLValues & ",@CustomField11"
                                    End If
                                    If itemGroupLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", itemGroupLineRet.CustomField12)
                                        lSQLFields = lSQLFields & ",CustomField12"
                                        lSQLValues = lSQLValues & ",@CustomField12"
                                    End If
                                    If itemGroupLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", itemGroupLineRet.CustomField13)
                                        lSQLFields = lSQLFields & ",CustomField13"
                                        lSQLValues = lSQLValues & ",@CustomField13"
                                    End If
                                    If itemGroupLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", itemGroupLineRet.CustomField14)
                                        lSQLFields = lSQLFields & ",CustomField14"
                                        lSQLValues = lSQLValues & ",@CustomField14"
                                    End If
                                    If itemGroupLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", itemGroupLineRet.CustomField15)
                                        lSQLFields = lSQLFields & ",CustomField15"
                                        lSQLValues = lSQLValues & ",@CustomField15"
                                    End If
                                    If itemGroupLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", itemGroupLineRet.PARENT_IDKEY)
                                        lSQLFields = lSQLFields & ",PARENT_IDKEY"
                                        lSQLValues = lSQLValues & ",@PARENT_IDKEY"
                                    End If
                                    ' -1 means no sequence number, as for the other child rows.
                                    If itemGroupLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", itemGroupLineRet.SeqNum.ToString)
                                        lSQLFields = lSQLFields & ",SeqNum"
                                        lSQLValues = lSQLValues & ",@SeqNum"
                                    End If


                                    ' Worked example: a group with TxnLineID, ItemGroupRef_ListID
                                    ' and TotalAmount set gives "INSERT INTO itemgrouplineret (
                                    ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                    ' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount )".
                                    lSQLInsert = lSQLInsert & lSQLFields & " ) VALUES ( " _
                                        & lSQLValues & " )"

                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = lSQLInsert
                                End With
                                ' The group row is inserted before its item lines. A failure here
                                ' stops the credit's remaining groups, so none of this group's
                                ' item lines are written.
                                commandMySQL.ExecuteNonQuery()
                                ' Disposed before the item-line delete. The shared field keeps
                                ' pointing to this command until the first item line below
                                ' replaces it.
                                commandMySQL.Dispose()

                                ' Group item lines go into the same itemlineret table as ordinary
                                ' item lines. Here the delete is keyed by the group line's
                                ' TxnLineID, not by the credit's TxnID, and it runs after the
                                ' group row itself is inserted. GroupPARENT_IDKEY, written below
                                ' when non-empty, is the column that sets these rows apart from
                                ' ordinary ones.
                                DeleteChildRecordFromDB("itemlineret", itemGroupLineRet.TxnLineID)

                                ' No cancellation check runs inside this loop, so all of a group's
                                ' item lines are written once the group row is in. A list that is
                                ' Nothing throws inside the per-credit Try and is logged like any
                                ' other failure.
                                For Each itemLineRet As ItemLineRet In itemGroupLineRet.itemLineRetList
                                    ' Reset for each group item line, so no column from the group
                                    ' row's INSERT carries into it.
                                    lSQLFields = ""
                                    lSQLValues = ""

                                    lSQLInsert = "INSERT INTO itemlineret ( "

                                    commandMySQL = New MySqlCommand
                                    With commandMySQL

                                        .Parameters.Clear()
                                        ' The columns follow the item-line phase exactly. Keep the
                                        ' two column lists in step when one of them changes.
                                        If itemLineRet.TxnLineID <> "" Then
                                            .Parameters.AddWithValue("@TxnLineID", itemLineRet.TxnLineID)
                                            lSQLFields = lSQLFields & "TxnLineID"
                                            lSQLValues = lSQLValues & "@TxnLineID"
                                        End If

                                        If itemLineRet.ItemRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@ItemRef_ListID", itemLineRet.ItemRef_ListID)
                                            lSQLFields = lSQLFields & ",ItemRef_ListID"
                                            lSQLValues = lSQLValues & ",@ItemRef_ListID"
                                        End If
                                        If itemLineRet.ItemRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@ItemRef_FullName", itemLineRet.ItemRef_FullName)
                                            lSQLFields = lSQLFields & ",ItemRef_FullName"
                                            lSQLValues = lSQLValues & ",@ItemRef_FullName"
                                        End If
                                        If itemLineRet.SalesRepRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineRet.SalesRepRef_ListID)
                                            lSQLFields = lSQLFields & ",SalesRepRef_ListID"
                                            lSQLValues = lSQLValues & ",@SalesRepRef_ListID"
                                        End If
                                        If itemLineRet.SalesRepRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineRet.SalesRepRef_FullName)
                                            lSQLFields = lSQLFields & ",SalesRepRef_FullName"
                                            lSQLValues = lSQLValues & ",@SalesRepRef_FullName"
                                        End If
                                        If itemLineRet.InvSiteRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineRet.InvSiteRef_ListID)
                                            lSQLFields = lSQLFields & ",InvSiteRef_ListID"
                                            lSQLValues = lSQLValues & ",@InvSiteRef_ListID"
                                        End If
                                        If itemLineRet.InvSiteRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineRet.InvSiteRef_FullName)
                                            lSQLFields = lSQLFields & ",InvSiteRef_FullName"
                                            lSQLValues = lSQLValues & ",@InvSiteRef_FullName"
                                        End If
                                        If itemLineRet.InvSiteLocRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineRet.InvSiteLocRef_ListID)
                                            lSQLFields = lSQLFields & ",InvSiteLocRef_ListID"
                                            lSQLValues = lSQLValues & ",@InvSiteLocRef_ListID"
                                        End If
                                        If itemLineRet.InvSiteLocRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineRet.InvSiteLocRef_FullName)
                                            lSQLFields = lSQLFields & ",InvSiteLocRef_FullName"
                                            lSQLValues = lSQLValues & ",@InvSiteLocRef_FullName"
                                        End If
                                        If itemLineRet.SerialNumber <> "" Then
                                            .Parameters.AddWithValue("@SerialNumber", itemLineRet.SerialNumber)
                                            lSQLFields = lSQLFields & ",SerialNumber"
                                            lSQLValues = lSQLValues & ",@SerialNumber"
                                        End If
                                        If itemLineRet.LotNumber <> "" Then
                                            .Parameters.AddWithValue("@LotNumber", itemLineRet.LotNumber)
                                            lSQLFields = lSQLFields & ",LotNumber"
                                            lSQLValues = lSQLValues & ",@LotNumber"
                                        End If
                                        ' Desc goes to the Description column, as in the item-line
                                        ' phase.
                                        If itemLineRet.Desc <> "" Then
                                            .Parameters.AddWithValue("@Description", itemLineRet.Desc)
                                            lSQLFields = lSQLFields & ",Description"
                                            lSQLValues = lSQLValues & ",@Description"
                                        End If
                                        If itemLineRet.Quantity <> "" Then
                                            .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                            lSQLFields = lSQLFields & ",Quantity"
                                            lSQLValues = lSQLValues & ",@Quantity"
                                        End If
                                        If itemLineRet.UnitOfMeasure <> "" Then
                                            .Parameters.AddWithValue("@UnitOfMeasure", itemLineRet.UnitOfMeasure)
                                            lSQLFields = lSQLFields & ",UnitOfMeasure"
                                            lSQLValues = lSQLValues & ",@UnitOfMeasure"
                                        End If
                                        If itemLineRet.Cost <> "" Then
                                            .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineRet.Cost, Globalization.CultureInfo.InvariantCulture))
                                            lSQLFields = lSQLFields & ",Cost"
                                            lSQLValues = lSQLValues & ",@Cost"
                                        End If
                                        If itemLineRet.Amount <> "" Then
                                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                            lSQLFields = lSQLFields & ",Amount"
                                            lSQLValues = lSQLValues & ",@Amount"
                                        End If
                                        If itemLineRet.CustomerRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@CustomerRef_ListID", itemLineRet.CustomerRef_ListID)
                                            lSQLFields = lSQLFields & ",CustomerRef_ListID"
                                            lSQLValues = lSQLValues & ",@CustomerRef_ListID"
                                        End If
                                        If itemLineRet.CustomerRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@CustomerRef_FullName", itemLineRet.CustomerRef_FullName)
                                            lSQLFields = lSQLFields & ",CustomerRef_FullName"
                                            lSQLValues = lSQLValues & ",@CustomerRef_FullName"
                                        End If
                                        If itemLineRet.ClassRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@ClassRef_ListID", itemLineRet.ClassRef_ListID)
                                            lSQLFields = lSQLFields & ",ClassRef_ListID"
                                            lSQLValues = lSQLValues & ",@ClassRef_ListID"
                                        End If
                                        If itemLineRet.ClassRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@ClassRef_FullName", itemLineRet.ClassRef_FullName)
                                            lSQLFields = lSQLFields & ",ClassRef_FullName"
                                            lSQLValues = lSQLValues & ",@ClassRef_FullName"
                                        End If
                                        If itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineRet.SalesTaxCodeRef_ListID)
                                            lSQLFields = lSQLFields & ",SalesTaxCodeRef_ListID"
                                            lSQLValues = lSQLValues & ",@SalesTaxCodeRef_ListID"
                                        End If
                                        If itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineRet.SalesTaxCodeRef_FullName)
                                            lSQLFields = lSQLFields & ",SalesTaxCodeRef_FullName"
                                            lSQLValues = lSQLValues & ",@SalesTaxCodeRef_FullName"
                                        End If
                                        If itemLineRet.BillableStatus <> "" Then
                                            .Parameters.AddWithValue("@BillableStatus", itemLineRet.BillableStatus)
                                            lSQLFields = lSQLFields & ",BillableStatus"
                                            lSQLValues = lSQLValues & ",@BillableStatus"
                                        End If
                                        If itemLineRet.LinkedTxnID <> "" Then
                                            .Parameters.AddWithValue("@LinkedTxnID", itemLineRet.LinkedTxnID)
                                            lSQLFields = lSQLFields & ",LinkedTxnID"
                                            lSQLValues = lSQLValues & ",@LinkedTxnID"
                                        End If
                                        If itemLineRet.LinkedTxnLineID <> "" Then
                                            .Parameters.AddWithValue("@LinkedTxnLineID", itemLineRet.LinkedTxnLineID)
                                            lSQLFields = lSQLFields & ",LinkedTxnLineID"
                                            lSQLValues = lSQLValues & ",@LinkedTxnLineID"
                                        End If
                                        If itemLineRet.CustomField1 <> "" Then
                                            .Parameters.AddWithValue("@CustomField1", itemLineRet.CustomField1)
                                            lSQLFields = lSQLFields & ",CustomField1"
                                            lSQLValues = lSQLValues & ",@CustomField1"
                                        End If
                                        If itemLineRet.CustomField2 <> "" Then
                                            .Parameters.AddWithValue("@CustomField2", itemLineRet.CustomField2)
                                            lSQLFields = lSQLFields & ",CustomField2"
                                            lSQLValues = lSQLValues & ",@CustomField2"
                                        End If
                                        If itemLineRet.CustomField3 <> "" Then
                                            .Parameters.AddWithValue("@CustomField3", itemLineRet.CustomField3)
                                            lSQLFields = lSQLFields & ",CustomField3"
                                            lSQLValues = lSQLValues & ",@CustomField3"
                                        End If
                                        If itemLineRet.CustomField4 <> "" Then
                                            .Parameters.AddWithValue("@CustomField4", itemLineRet.CustomField4)
                                            lSQLFields = lSQLFields & ",CustomField4"
                                            lSQLValues = lSQLValues & ",@CustomField4"
                                        End If

                                        If itemLineRet.CustomField5 <> "" Then
                                            .Parameters.AddWithValue("@CustomField5", itemLineRet.CustomField5)
                                            lSQLFields = lSQLFields & ",CustomField5"
                                            lSQLValues = lSQLValues & ",@CustomField5"
                                        End If
                                        If itemLineRet.CustomField6 <> "" Then
                                            .Parameters.AddWithValue("@CustomField6", itemLineRet.CustomField6)
                                            lSQLFields = lSQLFields & ",CustomField6"
                                            lSQLValues = lSQLValues & ",@CustomField6"
                                        End If
                                        If itemLineRet.CustomField7 <> "" Then
                                            .Parameters.AddWithValue("@CustomField7", itemLineRet.CustomField7)
                                            lSQLFields = lSQLFields & ",CustomField7"
                                            lSQLValues = lSQLValues & ",@CustomField7"
                                        End If
                                        If itemLineRet.CustomField8 <> "" Then
                                            .Parameters.AddWithValue("@CustomField8", itemLineRet.CustomField8)
                                            lSQLFields = lSQLFields & ",CustomField8"
                                            lSQLValues = lSQLValues & ",@CustomField8"
                                        End If
                                        If itemLineRet.CustomField9 <> "" Then
                                            .Parameters.AddWithValue("@CustomField9", itemLineRet.CustomField9)
                                            lSQLFields = lSQLFields & ",CustomField9"
                                            lSQLValues = lSQLValues & ",@CustomField9"
                                        End If
                                        If itemLineRet.CustomField10 <> "" Then
                                            .Parameters.AddWithValue("@CustomField10", itemLineRet.CustomField10)
                                            lSQLFields = lSQLFields & ",CustomField10"
                                            lSQLValues = lSQLValues & ",@CustomField10"
                                        End If
                                        If itemLineRet.CustomField11 <> "" Then
                                            .Parameters.AddWithValue("@CustomField11", itemLineRet.CustomField11)
                                            lSQLFields = lSQLFields & ",CustomField11"
                                            lSQLValues = lSQLValues & ",@CustomField11"
                                        End If
                                        If itemLineRet.CustomField12 <> "" Then
                                            .Parameters.AddWithValue("@CustomField12", itemLineRet.CustomField12)
                                            lSQLFields = lSQLFields & ",CustomField12"
                                            lSQLValues = lSQLValues & ",@CustomField12"
                                        End If
                                        If itemLineRet.CustomField13 <> "" Then
                                            .Parameters.AddWithValue("@CustomField13", itemLineRet.CustomField13)
                                            lSQLFields = lSQLFields & ",CustomField13"
                                            lSQLValues = lSQLValues & ",@CustomField13"
                                        End If
                                        If itemLineRet.CustomField14 <> "" Then
                                            .Parameters.AddWithValue("@CustomField14", itemLineRet.CustomField14)
                                            lSQLFields = lSQLFields & ",CustomField14"
                                            lSQLValues = lSQLValues & ",@CustomField14"
                                        End If
                                        If itemLineRet.CustomField15 <> "" Then
                                            .Parameters.AddWithValue("@CustomField15", itemLineRet.CustomField15)
                                            lSQLFields = lSQLFields & ",CustomField15"
                                            lSQLValues = lSQLValues & ",@CustomField15"
                                        End If
                                        If itemLineRet.PARENT_IDKEY <> "" Then
                                            .Parameters.AddWithValue("@PARENT_IDKEY", itemLineRet.PARENT_IDKEY)
                                            lSQLFields = lSQLFields & ",PARENT_IDKEY"
                                            lSQLValues = lSQLValues & ",@PARENT_IDKEY"
                                        End If
                                        ' Written only when it has text. A group item line whose
                                        ' GroupPARENT_IDKEY is empty is stored without that
                                        ' column.
                                        If itemLineRet.GroupPARENT_IDKEY <> "" Then
                                            .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineRet.GroupPARENT_IDKEY)
                                            lSQLFields = lSQLFields & ",GroupPARENT_IDKEY"
                                            lSQLValues = lSQLValues & ",@GroupPARENT_IDKEY"
                                        End If
                                        If itemLineRet.SeqNum <> -1 Then
                                            .Parameters.AddWithValue("@SeqNum", itemLineRet.SeqNum.ToString)
                                            lSQLFields = lSQLFields & ",SeqNum"
                                            lSQLValues = lSQLValues & ",@SeqNum"
                                        End If


                                        ' Worked example: an item line with only TxnLineID and
                                        ' GroupPARENT_IDKEY set gives "INSERT INTO itemlineret (
                                        ' TxnLineID,GroupPARENT_IDKEY ) VALUES (
                                        ' @TxnLineID,@GroupPARENT_IDKEY )".
                                        lSQLInsert = lSQLInsert & lSQLFields & " ) VALUES ( " _
                                            & lSQLValues & " )"

                                        .Connection = oConnMySQL
                                        .CommandType = CommandType.Text
                                        .CommandText = lSQLInsert
                                    End With
                                    ' Worked example: a credit with 2 groups of 3 item lines sends
                                    ' 1 itemgrouplineret delete. Each group then adds 1 group
                                    ' insert, 1 itemlineret delete and 3 item inserts. That makes
                                    ' 11 statements between START TRANSACTION and COMMIT.
                                    commandMySQL.ExecuteNonQuery()
                                    commandMySQL.Dispose()
                                Next

                            Next
                            ' Reached only after every group and all of its item lines succeeded.
                            ' The group rows, their item lines and both kinds of delete then
                            ' become visible together.
                            ExecMySQLTxnText("COMMIT")
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' The rollback request also covers the itemlineret deletes keyed by
                            ' group TxnLineIDs, because they ran inside the same transaction.
                            RollbackMySQLTxn()
                            ' A failure in a group row or in one of its item lines stops the rest
                            ' of this credit's groups. The logged statement is whichever one was
                            ' built last.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & vendorCredit.TxnID & ". " & lSQLInsert & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' Keyed by the credit's TxnID like the other Else deletes, and run outside
                        ' the inner Try and outside any transaction. If it throws, the remaining
                        ' credits are skipped.
                        DeleteChildRecordFromDB("itemgrouplineret", vendorCredit.TxnID)
                    End If

                Next
            Finally

            End Try
        End If
    End Sub


#End Region

End Class
