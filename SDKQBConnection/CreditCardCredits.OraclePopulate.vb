#Region "Imports"
Imports System.Data.OleDb
#End Region

Partial Public Class CreditCardCredits
#Region "Member Variables"

#End Region

#Region "Database Code"

#Region "Oracle"
    ''' <summary>
    ''' Writes each credit-card credit in the list to the creditcardcredit table, then rewrites its
    ''' expense, item and item-group lines when gSupportSubTablesPopulate is set. The header rows
    ''' are all written in one pass, and the three line tables follow in three further passes over
    ''' the same list. A failure in one record is logged and the loop moves on to the next record. A
    ''' cancel leaves the method at once, and the rows already written stay in the database, because
    ''' nothing here undoes them.
    ''' </summary>
    Private Sub OraclePopulate(_CreditCardCreditList As List(Of CreditCardCredit))
        ' strSql holds only the text of the existence query. It is assigned just before that
        ' query's command is built, and nothing else in the method reads it.
        Dim strSql As String = ""
        ' strSqlInsert collects the column names of the INSERT being built, with a comma in front
        ' of every name after the first. The header pass and all three line passes share it, and
        ' it is emptied before each statement.
        Dim strSqlInsert As String = ""
        ' strSqlValues collects the colon placeholders that match strSqlInsert. Every block that
        ' appends to one list appends to the other in the same step, so both lists hold the same
        ' number of entries in the same order.
        Dim strSqlValues As String = ""
        ' strSqlUpdate holds the text of every write in the method, whether UPDATE or INSERT,
        ' header row or line row. Each catch block logs this variable, so the log shows the last
        ' text assigned here, even when that statement never ran.
        Dim strSqlUpdate As String = ""

        ' iCount starts at 0, so the insert path is taken for any record processed before the
        ' existence query has run.
        Dim iCount As Object = 0

            ' Each record is handled inside its own Try, so an exception from one record's query
            ' or write is logged and the loop goes on to the next record. An empty list skips this
            ' loop and all three line passes, and the method then returns without touching the
            ' database.
            For Each objCreditCardCredit As CreditCardCredit In _CreditCardCreditList
                ' The Try covers the events, the cancel check, the existence query and the write,
                ' so an exception raised by an event handler is caught and logged against this
                ' record like a database error.
                Try
                    ' The status text is raised again for every record, so listeners receive the
                    ' same message once per record.
                    RaiseEvent StatusEvent("Sending to database: CreditCardCredit")

                    ' gRecordSent goes up before the cancel check. A record reached after the user
                    ' cancels is counted as sent and shown in progress, even though nothing is
                    ' written for it.
                    gRecordSent += 1
                    ' Progress is reported against gtotalRecord. gRecordSent and gtotalRecord are
                    ' globals, so the count continues from whatever value they had when this
                    ' method started. For example, gRecordSent at 2 with gtotalRecord 10 reports 3
                    ' of 10 for the next record.
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' gCancel is read here but never reset in this method. If it becomes True
                    ' after record 3 has passed this check, record 3 is still written. Record 4
                    ' then has its counter raised and its progress reported, and the method
                    ' returns with records 1 to 3 in the table.
                    If gCancel Then
                        ' CancelEvent is the last event this method raises before it returns, so
                        ' listeners get no further StatusEvent or RecordEvent from this call.
                        RaiseEvent CancelEvent()
                        ' Exit Sub skips the line-table passes for every record, including the
                        ' records whose headers were already written. Those headers stay in the
                        ' table with their old lines, or with no lines if they were inserted.
                        Exit Sub
                    End If

                    ' The existence query runs only when gSupportUserDataField is True,
                    ' gAppendData is empty or a refresh is writing. VB's Or evaluates every side, so
                    ' the globals are always read. When no condition holds, no query runs and iCount
                    ' keeps the value the previous record left in it, which is 0 before any query
                    ' has run.
                    If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                        ' COUNT(*) without GROUP BY always returns exactly one row, so
                        ' ExecuteScalar gets a number even when no row matches. A new TxnID gives
                        ' 0, not Nothing, and the insert path is then taken.
                        strSql = "SELECT COUNT(*) FROM creditcardcredit WHERE TxnID = :TxnID"

                        ' This command gets its connection through the constructor. The write
                        ' commands below set Connection only after their text is built.
                        commandOracle = New Global.Oracle.ManagedDataAccess.Client.OracleCommand(strSql, oConnOracle)
                        ' OracleCommand binds parameters by position unless BindByName is set.
                        ' Because of that, each Parameters.Add in this method must come in the
                        ' same order as its placeholder in the SQL text, and the matching names
                        ' alone are not enough. Here there is one placeholder and one parameter.
                        commandOracle.Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", objCreditCardCredit.TxnID))

                        ' The count arrives as a boxed number from the provider. Assigning it
                        ' replaces the value left by the previous record, so the branch below
                        ' always follows this record's own query whenever the query ran.
                        iCount = commandOracle.ExecuteScalar()
                        ' The command is disposed straight after the scalar read. If ExecuteScalar
                        ' throws, this line is skipped, and the catch at the end of the record
                        ' disposes the command instead.
                        commandOracle.Dispose()
                    End If
                    ' COUNT(*) can be more than 1 if the table holds the TxnID twice. Any count
                    ' above 0 takes the update path, and the UPDATE then changes every row with
                    ' that TxnID. iCount is an Object because ExecuteScalar returns Object, so
                    ' this comparison is late-bound and relies on Option Strict being off.
                    If iCount > 0 Then
                        ' Only fields with a non-empty value go into the SET list. An empty field
                        ' therefore leaves its stored column as it is, and this differs from
                        ' writing an empty value. The text keeps growing through the block below
                        ' until the WHERE clause is added.
                        strSqlUpdate = "UPDATE creditcardcredit Set "

                        commandOracle = New Global.Oracle.ManagedDataAccess.Client.OracleCommand
                        With commandOracle
                            .Parameters.Clear()

                            ' TimeCreated is the first SET item and is the only one appended
                            ' without a leading comma. Every later field adds its own comma in
                            ' front.
                            If objCreditCardCredit.TimeCreated <> "" Then
                                ' The guard keeps empty strings away from Convert.ToDateTime. A
                                ' value that does not parse under the current culture throws
                                ' FormatException, and the catch at the end of this record then
                                ' logs it, so this record is neither updated nor counted.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(objCreditCardCredit.TimeCreated)))
                                ' If TimeCreated is empty, the first field that is set puts a
                                ' leading comma after "Set". The Replace after the WHERE clause
                                ' removes that comma.
                                strSqlUpdate += "TimeCreated=:TimeCreated"
                            End If
                            If objCreditCardCredit.TimeModified <> "" Then
                                ' Convert.ToDateTime parses with the current culture's rules. Text
                                ' that carries a UTC offset is converted to the machine's local
                                ' time, so the stored value can differ from the clock time in the
                                ' source text.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(objCreditCardCredit.TimeModified)))
                                strSqlUpdate += ",TimeModified=:TimeModified"
                            End If
                            If objCreditCardCredit.EditSequence <> "" Then
                                ' EditSequence is sent as text with no conversion, like every
                                ' reference, name and free-text field. The parameter's Oracle type
                                ' is inferred from the .NET value: strings go as character data,
                                ' Convert.ToDateTime results as dates and Convert.ToDecimal
                                ' results as numbers.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", objCreditCardCredit.EditSequence))
                                strSqlUpdate += ",EditSequence=:EditSequence"
                            End If
                            If objCreditCardCredit.TxnNumber <> "" Then
                                ' TxnNumber is passed as the raw string with no numeric
                                ' conversion. Any conversion to the column's type is left to the
                                ' database, so text it cannot convert makes ExecuteNonQuery throw,
                                ' and the record goes to the catch.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", objCreditCardCredit.TxnNumber))
                                strSqlUpdate += ",TxnNumber=:TxnNumber"
                            End If
                            If objCreditCardCredit.AccountRef_ListID <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("AccountRef_ListID", objCreditCardCredit.AccountRef_ListID))
                                ' The ListID and FullName of each reference are tested separately,
                                ' so one can be rewritten while the other keeps its stored value.
                                ' For example, a record with only AccountRef_FullName set rewrites
                                ' that column and leaves AccountRef_ListID as it was.
                                strSqlUpdate += ",AccountRef_ListID=:AccountRef_ListID"
                            End If
                            If objCreditCardCredit.AccountRef_FullName <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("AccountRef_FullName", objCreditCardCredit.AccountRef_FullName))
                                strSqlUpdate += ",AccountRef_FullName=:AccountRef_FullName"
                            End If
                            If objCreditCardCredit.PayeeEntityRef_ListID <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_ListID", objCreditCardCredit.PayeeEntityRef_ListID))
                                ' The payee reference follows the same rule. A missing
                                ' PayeeEntityRef_ListID leaves the stored one in place even when
                                ' the FullName changes.
                                strSqlUpdate += ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                            End If
                            If objCreditCardCredit.PayeeEntityRef_FullName <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_FullName", objCreditCardCredit.PayeeEntityRef_FullName))
                                strSqlUpdate += ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                            End If
                            If objCreditCardCredit.TxnDate <> "" Then
                                ' Date-only text converts to midnight of that day, so the TxnDate
                                ' parameter carries a time part of 00:00:00.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(objCreditCardCredit.TxnDate)))
                                strSqlUpdate += ",TxnDate=:TxnDate"
                            End If
                            If objCreditCardCredit.Amount <> "" Then
                                ' Convert.ToDecimal parses with the invariant culture, so a dot is
                                ' always the decimal separator in the source text. A
                                ' parse failure abandons this record in the same way as a bad
                                ' date.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(objCreditCardCredit.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                                ' The invariant parse also accepts a comma as a thousands
                                ' separator, so "1,234.50" becomes 1234.50. Every conversion in
                                ' this block runs while the text is being built, so a bad value
                                ' throws before any SQL is sent and no partial update reaches the
                                ' table.
                                strSqlUpdate += ",Amount=:Amount"
                            End If
                            If objCreditCardCredit.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", objCreditCardCredit.CurrencyRef_ListID))
                                ' The currency reference fields are plain strings, so a ListID
                                ' without a FullName, or the other way round, is written as given.
                                strSqlUpdate += ",CurrencyRef_ListID=:CurrencyRef_ListID"
                            End If
                            If objCreditCardCredit.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", objCreditCardCredit.CurrencyRef_FullName))
                                strSqlUpdate += ",CurrencyRef_FullName=:CurrencyRef_FullName"
                            End If
                            If objCreditCardCredit.ExchangeRate <> "" Then
                                ' ExchangeRate and AmountInHomeCurrency are converted to Decimal
                                ' like Amount, so any of the three can fail the record on text
                                ' that does not parse.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(objCreditCardCredit.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture)))
                                ' Convert.ToDecimal with an explicit provider does not accept an
                                ' exponent, so text such as "1E-2" throws FormatException here,
                                ' and the record goes to the catch unwritten.
                                strSqlUpdate += ",ExchangeRate=:ExchangeRate"
                            End If
                            If objCreditCardCredit.AmountInHomeCurrency <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(objCreditCardCredit.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture)))
                                ' AmountInHomeCurrency is converted on its own. Nothing here
                                ' checks it against Amount multiplied by ExchangeRate, so the
                                ' three values are stored exactly as the source gives them.
                                strSqlUpdate += ",AmountInHomeCurrency=:AmountInHomeCurrency"
                            End If
                            If objCreditCardCredit.RefNumber <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", objCreditCardCredit.RefNumber))
                                ' RefNumber is stored as text exactly as received, so leading
                                ' zeros or letters in it are kept.
                                strSqlUpdate += ",RefNumber=:RefNumber"
                            End If
                            If objCreditCardCredit.Memo <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Memo", objCreditCardCredit.Memo))
                                ' Memo is passed unchanged, with no trimming or length check. If
                                ' the column rejects the value, ExecuteNonQuery throws, and the
                                ' whole update for this record is abandoned and logged.
                                strSqlUpdate += ",Memo=:Memo"
                            End If
                            If objCreditCardCredit.IsTaxIncluded <> "" Then
                                ' IsTaxIncluded is passed as the raw string, and no conversion is
                                ' done here. The column receives whatever text the source holds.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxIncluded", objCreditCardCredit.IsTaxIncluded))
                                strSqlUpdate += ",IsTaxIncluded=:IsTaxIncluded"
                            End If
                            If objCreditCardCredit.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", objCreditCardCredit.SalesTaxCodeRef_ListID))
                                ' The sales-tax code reference follows the same independent ListID
                                ' and FullName rule as the other references in this list.
                                strSqlUpdate += ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                            End If
                            If objCreditCardCredit.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", objCreditCardCredit.SalesTaxCodeRef_FullName))
                                strSqlUpdate += ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                            End If
                            If objCreditCardCredit.ExternalGUID <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", objCreditCardCredit.ExternalGUID))
                                ' ExternalGUID is passed as the raw string, so its format is
                                ' whatever the source supplied.
                                strSqlUpdate += ",ExternalGUID=:ExternalGUID"
                            End If
                            ' LSData is written on every update, even though it is never written
                            ' on insert. Oracle stores an empty string as NULL, so each update
                            ' sets LSData to NULL.
                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                            ' The LSData placeholder is added on every update, so the SET list is
                            ' never empty, even when every optional field is empty.
                            strSqlUpdate += ",LSData=:LSData"

                            ' UserData is written only when it is non-empty, so an empty value
                            ' leaves the stored UserData unchanged on update.
                            If objCreditCardCredit.UserData <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("UserData", objCreditCardCredit.UserData))
                                ' UserData is the last optional SET item before the WHERE clause.
                                ' Its parameter comes after LSData's, matching the order of the
                                ' placeholders in the text.
                                strSqlUpdate += ",UserData=:UserData"
                            End If
                            ' The TxnID parameter is added last because its placeholder sits in
                            ' the WHERE clause at the end of the text, and positional binding
                            ' needs the two orders to match. Example: a record with only
                            ' TimeCreated and Amount set gives "UPDATE creditcardcredit Set
                            ' TimeCreated=:TimeCreated,Amount=:Amount,LSData=:LSData WHERE
                            ' TxnID=:TxnID" with four parameters in that same order.
                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(objCreditCardCredit.TxnID, "")))
                            ' A leading space separates the WHERE clause from the last SET item.
                            ' After this line the text is complete except for the comma cleanup
                            ' that follows.
                            strSqlUpdate += " WHERE TxnID=:TxnID"
                            ' The Replace matches only the exact text "UPDATE creditcardcredit Set
                            ' ,", which occurs when TimeCreated was empty. Example: a record with
                            ' every optional field empty builds "UPDATE creditcardcredit Set
                            ' ,LSData=:LSData WHERE TxnID=:TxnID", and this line turns it into
                            ' "UPDATE creditcardcredit Set LSData=:LSData WHERE TxnID=:TxnID".
                            strSqlUpdate = strSqlUpdate.Replace("UPDATE creditcardcredit Set ,", "UPDATE creditcardcredit Set ")

                            ' A new command is created for every statement, and the connection is
                            ' set only after the text is built. oConnOracle must already be open
                            ' when this method is entered, because nothing here opens it.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = strSqlUpdate
                        End With
                        ' ExecuteNonQuery does not report whether any row matched. gRowsUpdated
                        ' goes up by 1 for every successful call, even when the WHERE clause
                        ' touches zero rows or several rows.
                        commandOracle.ExecuteNonQuery()
                        ' The command is disposed before the counter is raised. If ExecuteNonQuery
                        ' throws, this line and the counter are both skipped, and the catch
                        ' disposes the command.
                        commandOracle.Dispose()
                        ' The counters change only after the statement has run without an
                        ' exception, so records that failed are in neither gRowsUpdated nor
                        ' gRowsAdded.
                        gRowsUpdated += 1
                    Else
                        ' Both lists are reset for each record. Without this, the column and value
                        ' lists would carry over from the previous record's insert.
                        strSqlValues = ""
                        strSqlInsert = ""
                        ' strSqlUpdate holds the INSERT text here as well. The catch below logs
                        ' this variable, so the log shows the statement being built or run for
                        ' this record.
                        strSqlUpdate = "INSERT INTO creditcardcredit ( "

                        ' Each statement gets a new command object, so no parameter from the
                        ' existence query or from an earlier record can appear in this statement's
                        ' parameter list.
                        commandOracle = New Global.Oracle.ManagedDataAccess.Client.OracleCommand
                        With commandOracle
                            .Parameters.Clear()

                            ' TxnID is the first column and is appended without a leading comma.
                            ' Every later column adds its own comma in front, which keeps the
                            ' column list and the value list in step.
                            If objCreditCardCredit.TxnID <> "" Then
                                ' The TxnID inserted here is the value the existence query
                                ' searches for. A later run with the same TxnID finds this row and
                                ' takes the update path instead of inserting again.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", objCreditCardCredit.TxnID))
                                strSqlInsert += "TxnID"
                                strSqlValues += ":TxnID"
                            End If
                            If objCreditCardCredit.TimeCreated <> "" Then
                                ' As in the update, each date and decimal conversion happens while
                                ' the text is being built, before ExecuteNonQuery. A value that
                                ' fails to convert therefore stops the record before any row is
                                ' inserted, so no partial header row is written.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(objCreditCardCredit.TimeCreated)))
                                strSqlInsert += ",TimeCreated"
                                strSqlValues += ",:TimeCreated"
                            End If
                            If objCreditCardCredit.TimeModified <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(objCreditCardCredit.TimeModified)))
                                strSqlInsert += ",TimeModified"
                                strSqlValues += ",:TimeModified"
                            End If
                            If objCreditCardCredit.EditSequence <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", objCreditCardCredit.EditSequence))
                                strSqlInsert += ",EditSequence"
                                strSqlValues += ",:EditSequence"
                            End If
                            If objCreditCardCredit.TxnNumber <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", objCreditCardCredit.TxnNumber))
                                strSqlInsert += ",TxnNumber"
                                strSqlValues += ",:TxnNumber"
                            End If
                            If objCreditCardCredit.AccountRef_ListID <> "" Then
                                ' Each reference pair is tested field by field here too, so an
                                ' insert can carry a ListID without its FullName, and the missing
                                ' column is simply left out of the column list.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("AccountRef_ListID", objCreditCardCredit.AccountRef_ListID))
                                strSqlInsert += ",AccountRef_ListID"
                                strSqlValues += ",:AccountRef_ListID"
                            End If
                            If objCreditCardCredit.AccountRef_FullName <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("AccountRef_FullName", objCreditCardCredit.AccountRef_FullName))
                                strSqlInsert += ",AccountRef_FullName"
                                strSqlValues += ",:AccountRef_FullName"
                            End If
                            If objCreditCardCredit.PayeeEntityRef_ListID <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_ListID", objCreditCardCredit.PayeeEntityRef_ListID))
                                strSqlInsert += ",PayeeEntityRef_ListID"
                                strSqlValues += ",:PayeeEntityRef_ListID"
                            End If
                            If objCreditCardCredit.PayeeEntityRef_FullName <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_FullName", objCreditCardCredit.PayeeEntityRef_FullName))
                                strSqlInsert += ",PayeeEntityRef_FullName"
                                strSqlValues += ",:PayeeEntityRef_FullName"
                            End If
                            If objCreditCardCredit.TxnDate <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(objCreditCardCredit.TxnDate)))
                                strSqlInsert += ",TxnDate"
                                strSqlValues += ",:TxnDate"
                            End If
                            If objCreditCardCredit.Amount <> "" Then
                                ' Amount, ExchangeRate and AmountInHomeCurrency are parsed with
                                ' the invariant culture here too, so the same text gives the same
                                ' decimal on the insert path as on the update path.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(objCreditCardCredit.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                                strSqlInsert += ",Amount"
                                strSqlValues += ",:Amount"
                            End If
                            If objCreditCardCredit.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", objCreditCardCredit.CurrencyRef_ListID))
                                strSqlInsert += ",CurrencyRef_ListID"
                                strSqlValues += ",:CurrencyRef_ListID"
                            End If
                            If objCreditCardCredit.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", objCreditCardCredit.CurrencyRef_FullName))
                                strSqlInsert += ",CurrencyRef_FullName"
                                strSqlValues += ",:CurrencyRef_FullName"
                            End If
                            If objCreditCardCredit.ExchangeRate <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(objCreditCardCredit.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture)))
                                strSqlInsert += ",ExchangeRate"
                                strSqlValues += ",:ExchangeRate"
                            End If
                            If objCreditCardCredit.AmountInHomeCurrency <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(objCreditCardCredit.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture)))
                                strSqlInsert += ",AmountInHomeCurrency"
                                strSqlValues += ",:AmountInHomeCurrency"
                            End If
                            If objCreditCardCredit.RefNumber <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", objCreditCardCredit.RefNumber))
                                strSqlInsert += ",RefNumber"
                                strSqlValues += ",:RefNumber"
                            End If
                            If objCreditCardCredit.Memo <> "" Then
                                ' Memo is inserted unchanged, with no trimming or length limit
                                ' applied here.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Memo", objCreditCardCredit.Memo))
                                strSqlInsert += ",Memo"
                                strSqlValues += ",:Memo"
                            End If
                            If objCreditCardCredit.IsTaxIncluded <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxIncluded", objCreditCardCredit.IsTaxIncluded))
                                strSqlInsert += ",IsTaxIncluded"
                                strSqlValues += ",:IsTaxIncluded"
                            End If
                            If objCreditCardCredit.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", objCreditCardCredit.SalesTaxCodeRef_ListID))
                                strSqlInsert += ",SalesTaxCodeRef_ListID"
                                strSqlValues += ",:SalesTaxCodeRef_ListID"
                            End If
                            If objCreditCardCredit.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", objCreditCardCredit.SalesTaxCodeRef_FullName))
                                strSqlInsert += ",SalesTaxCodeRef_FullName"
                                strSqlValues += ",:SalesTaxCodeRef_FullName"
                            End If
                            If objCreditCardCredit.ExternalGUID <> "" Then
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", objCreditCardCredit.ExternalGUID))
                                strSqlInsert += ",ExternalGUID"
                                strSqlValues += ",:ExternalGUID"
                            End If
                            If objCreditCardCredit.UserData <> "" Then
                                ' UserData is the last optional column. The insert has no LSData
                                ' column, so LSData on a new row is whatever the table supplies
                                ' when the column is left out.
                                .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("UserData", objCreditCardCredit.UserData))
                                strSqlInsert += ",UserData"
                                strSqlValues += ",:UserData"
                            End If

                            ' The column list and the placeholder list are built in the same
                            ' order, and the parameters are added in that order too. Example:
                            ' TxnID, TxnDate and Amount set gives "INSERT INTO creditcardcredit (
                            ' TxnID,TxnDate,Amount ) VALUES ( :TxnID,:TxnDate,:Amount )". Columns
                            ' for empty fields are left out, so they take whatever the table
                            ' supplies for a missing column.
                            strSqlUpdate += strSqlInsert & " ) VALUES ( " & strSqlValues & " )"
                            ' The connection is assigned only after the text and parameters are
                            ' complete, as on the update path. oConnOracle is used here as it
                            ' stands.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = strSqlUpdate
                        End With
                        ' The insert runs as a single statement, and its result is not read, so
                        ' the code assumes one row per successful call.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' gRowsAdded goes up only after the insert succeeds. A constraint
                        ' violation, for example on a TxnID already present, is caught below and
                        ' is not counted.
                        gRowsAdded += 1
                    End If
                Catch ex As Exception
                    ' If the failure happens before this record creates a command, for example
                    ' inside an event handler, the variable still refers to the previous
                    ' statement's command, which was already disposed. A repeated Dispose call is
                    ' expected to do nothing for IDisposable types.
                    If commandOracle IsNot Nothing Then
                        commandOracle.Dispose()
                    End If
                    ' The log entry carries the TxnID, the statement text as it stood at the
                    ' failure, and the exception message. NewError records the message again under
                    ' TableNameQB. After that, the loop carries on with the next record.
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & objCreditCardCredit.TxnID & ". " & strSqlUpdate & " " & ex.Message, gMyName, False)
                    ' The record is reported a second time after the log entry, with the exception
                    ' message only. The failed statement text appears only in the log line above.
                    NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                End Try
            Next

            ' The line tables are written only after every header row has been attempted. They are
            ' written even for records whose header write failed above, because this pass does not
            ' check that outcome.
            If gSupportSubTablesPopulate Then
                ' Each of the three line passes walks the whole list again. With three credits,
                ' the expense lines of all three are written before any item line, and a cancel
                ' that stops a later pass leaves the earlier passes complete for every credit.
                For Each objCreditCardCredit As CreditCardCredit In _CreditCardCreditList

                    ' The old lines are deleted and replaced when the incoming list has entries.
                    ' For a credit that arrives with no expense lines, the Else below only deletes
                    ' the expense lines already stored.
                    If objCreditCardCredit.expenseLineRetList.Count > 0 Then
                        ' The Try in each line pass wraps one credit's delete and inserts
                        ' together, so a failure in one credit's lines does not stop the pass from
                        ' moving on to the next credit.
                        Try
                            ' Cancel is checked once per credit that has lines, before its delete.
                            ' A credit already being written finishes its lines before the cancel
                            ' takes effect.
                            If gCancel Then
                                ' A cancel here leaves every header row written and the expense
                                ' lines of earlier credits replaced. The item lines and item
                                ' groups of all credits keep their previous stored state.
                                RaiseEvent CancelEvent()
                                Exit Sub
                            End If
                            ' The delete comes before the inserts so the stored lines are replaced
                            ' rather than added to. If an insert fails partway, the lines inserted
                            ' before the failure stay in place and the remaining lines of this
                            ' credit are not written.
                            DeleteChildRecordFromDB("expenselineret", objCreditCardCredit.TxnID)
                            ' StatusEvent is raised once per credit that has expense lines, not
                            ' once per line, and only after that credit's delete has succeeded.
                            RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                            ' The line counters are local Longs. gRecordSent is not changed by any
                            ' line pass, so the header count stays at the value the header loop
                            ' left.
                            Dim iRetExpenseCount As Long = 0
                            ' Progress for lines restarts at 1 for each credit and counts only
                            ' that credit's expense lines. For example, a credit with 4 lines
                            ' reports 1 of 4 through 4 of 4, and the next credit starts again at
                            ' 1.
                            Dim iRetExpenseTotal As Long = objCreditCardCredit.expenseLineRetList.Count
                            For Each objExpenseLineRet As ExpenseLineRet In objCreditCardCredit.expenseLineRetList
                                iRetExpenseCount += 1
                                ' After the header pass reports, for example, 10 of 10, the first
                                ' credit with 4 expense lines reports 1 of 4. Listeners receive
                                ' line counts through the same event, so the scale of the progress
                                ' changes between passes.
                                RaiseEvent RecordEvent(iRetExpenseCount, iRetExpenseTotal)
                                ' Both lists are reset for each line, so every line builds its own
                                ' column list.
                                strSqlValues = ""
                                strSqlInsert = ""
                                ' Line rows are never updated in this method. They are removed by
                                ' the delete above and then inserted again, so a line's stored
                                ' columns always come from the latest list.
                                strSqlUpdate = "INSERT INTO expenselineret ( "

                                commandOracle = New Global.Oracle.ManagedDataAccess.Client.OracleCommand
                                With commandOracle
                                    .Parameters.Clear()

                                    ' TxnLineID is the first column of the line row and carries no
                                    ' leading comma. Every later column adds its own comma in
                                    ' front.
                                    If objExpenseLineRet.TxnLineID <> "" Then
                                        ' If TxnLineID is empty, the first column that is set is
                                        ' appended with its leading comma, exactly as it is
                                        ' written in the code.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", objExpenseLineRet.TxnLineID))
                                        strSqlInsert += "TxnLineID"
                                        strSqlValues += ":TxnLineID"
                                    End If
                                    If objExpenseLineRet.AccountRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("AccountRef_ListID", objExpenseLineRet.AccountRef_ListID))
                                        strSqlInsert += ",AccountRef_ListID"
                                        strSqlValues += ",:AccountRef_ListID"
                                    End If
                                    If objExpenseLineRet.AccountRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("AccountRef_FullName", objExpenseLineRet.AccountRef_FullName))
                                        strSqlInsert += ",AccountRef_FullName"
                                        strSqlValues += ",:AccountRef_FullName"
                                    End If
                                    If objExpenseLineRet.Amount <> "" Then
                                        ' Expense Amount uses the same invariant decimal parse as
                                        ' the header. A bad value throws, and the remaining
                                        ' expense lines of this credit are not inserted.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(objExpenseLineRet.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                                        strSqlInsert += ",Amount"
                                        strSqlValues += ",:Amount"
                                    End If
                                    If objExpenseLineRet.Memo <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Memo", objExpenseLineRet.Memo))
                                        strSqlInsert += ",Memo"
                                        strSqlValues += ",:Memo"
                                    End If
                                    If objExpenseLineRet.CustomerRef_ListID <> "" Then
                                        ' The customer, class, sales-tax and sales-rep references
                                        ' on a line each have a ListID and a FullName that are
                                        ' written independently, as on the header.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", objExpenseLineRet.CustomerRef_ListID))
                                        strSqlInsert += ",CustomerRef_ListID"
                                        strSqlValues += ",:CustomerRef_ListID"
                                    End If
                                    If objExpenseLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", objExpenseLineRet.CustomerRef_FullName))
                                        strSqlInsert += ",CustomerRef_FullName"
                                        strSqlValues += ",:CustomerRef_FullName"
                                    End If
                                    If objExpenseLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", objExpenseLineRet.ClassRef_ListID))
                                        strSqlInsert += ",ClassRef_ListID"
                                        strSqlValues += ",:ClassRef_ListID"
                                    End If
                                    If objExpenseLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", objExpenseLineRet.ClassRef_FullName))
                                        strSqlInsert += ",ClassRef_FullName"
                                        strSqlValues += ",:ClassRef_FullName"
                                    End If
                                    If objExpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", objExpenseLineRet.SalesTaxCodeRef_ListID))
                                        strSqlInsert += ",SalesTaxCodeRef_ListID"
                                        strSqlValues += ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If objExpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", objExpenseLineRet.SalesTaxCodeRef_FullName))
                                        strSqlInsert += ",SalesTaxCodeRef_FullName"
                                        strSqlValues += ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If objExpenseLineRet.BillableStatus <> "" Then
                                        ' BillableStatus is inserted as the raw string, with no
                                        ' check against a fixed set of values.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("BillableStatus", objExpenseLineRet.BillableStatus))
                                        strSqlInsert += ",BillableStatus"
                                        strSqlValues += ",:BillableStatus"
                                    End If
                                    If objExpenseLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_ListID", objExpenseLineRet.SalesRepRef_ListID))
                                        strSqlInsert += ",SalesRepRef_ListID"
                                        strSqlValues += ",:SalesRepRef_ListID"
                                    End If
                                    If objExpenseLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_FullName", objExpenseLineRet.SalesRepRef_FullName))
                                        strSqlInsert += ",SalesRepRef_FullName"
                                        strSqlValues += ",:SalesRepRef_FullName"
                                    End If

                                    ' CustomField1 to CustomField15 are written only when
                                    ' non-empty, like the other fields, so an empty custom field
                                    ' leaves its column out of the insert.
                                    If objExpenseLineRet.CustomField1 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", objExpenseLineRet.CustomField1))
                                        strSqlInsert += ",CustomField1"
                                        strSqlValues += ",:CustomField1"
                                    End If
                                    If objExpenseLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", objExpenseLineRet.CustomField2))
                                        strSqlInsert += ",CustomField2"
                                        strSqlValues += ",:CustomField2"
                                    End If
                                    If objExpenseLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", objExpenseLineRet.CustomField3))
                                        strSqlInsert += ",CustomField3"
                                        strSqlValues += ",:CustomField3"
                                    End If
                                    If objExpenseLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", objExpenseLineRet.CustomField4))
                                        strSqlInsert += ",CustomField4"
                                        strSqlValues += ",:CustomField4"
                                    End If
                                    If objExpenseLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", objExpenseLineRet.CustomField5))
                                        strSqlInsert += ",CustomField5"
                                        strSqlValues += ",:CustomField5"
                                    End If
                                    If objExpenseLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", objExpenseLineRet.CustomField6))
                                        strSqlInsert += ",CustomField6"
                                        strSqlValues += ",:CustomField6"
                                    End If
                                    If objExpenseLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", objExpenseLineRet.CustomField7))
                                        strSqlInsert += ",CustomField7"
                                        strSqlValues += ",:CustomField7"
                                    End If
                                    If objExpenseLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", objExpenseLineRet.CustomField8))
                                        strSqlInsert += ",CustomField8"
                                        strSqlValues += ",:CustomField8"
                                    End If
                                    If objExpenseLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", objExpenseLineRet.CustomField9))
                                        strSqlInsert += ",CustomField9"
                                        strSqlValues += ",:CustomField9"
                                    End If
                                    If objExpenseLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", objExpenseLineRet.CustomField10))
                                        strSqlInsert += ",CustomField10"
                                        strSqlValues += ",:CustomField10"
                                    End If
                                    If objExpenseLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", objExpenseLineRet.CustomField11))
                                        strSqlInsert += ",CustomField11"
                                        strSqlValues += ",:CustomField11"
                                    End If
                                    If objExpenseLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", objExpenseLineRet.CustomField12))
                                        strSqlInsert += ",CustomField12"
                                        strSqlValues += ",:CustomField12"
                                    End If
                                    If objExpenseLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", objExpenseLineRet.CustomField13))
                                        strSqlInsert += ",CustomField13"
                                        strSqlValues += ",:CustomField13"
                                    End If
                                    If objExpenseLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", objExpenseLineRet.CustomField14))
                                        strSqlInsert += ",CustomField14"
                                        strSqlValues += ",:CustomField14"
                                    End If
                                    If objExpenseLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", objExpenseLineRet.CustomField15))
                                        strSqlInsert += ",CustomField15"
                                        strSqlValues += ",:CustomField15"
                                    End If
                                    ' PARENT_IDKEY is written only when non-empty. The delete
                                    ' above is keyed on the credit's TxnID, not on this value.
                                    If objExpenseLineRet.PARENT_IDKEY <> "" Then
                                        ' No column written for an expense line holds the credit's
                                        ' TxnID. PARENT_IDKEY is the only parent value written,
                                        ' and only when it is non-empty.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", objExpenseLineRet.PARENT_IDKEY))
                                        strSqlInsert += ",PARENT_IDKEY"
                                        strSqlValues += ",:PARENT_IDKEY"
                                    End If
                                    ' SeqNum is always added, so every line insert has at least
                                    ' one column even when all the string fields are empty.
                                    ' Example: a line with only TxnLineID set gives "INSERT INTO
                                    ' expenselineret ( TxnLineID,SeqNum ) VALUES (
                                    ' :TxnLineID,:SeqNum )".
                                    .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", objExpenseLineRet.SeqNum))
                                    strSqlInsert += ",SeqNum"
                                    strSqlValues += ",:SeqNum"

                                    ' The placeholders follow the same order as the parameters
                                    ' added above, which positional binding requires.
                                    strSqlUpdate += strSqlInsert & " ) VALUES ( " & strSqlValues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = strSqlUpdate
                                End With
                                commandOracle.ExecuteNonQuery()
                                ' Each expense line's command is disposed before the next line
                                ' builds a new one. A failure skips this Dispose and leaves the
                                ' command to the next statement, because this catch does not
                                ' dispose it.
                                commandOracle.Dispose()
                            Next
                        Catch ex As Exception
                            ' One failing line ends the rest of this credit's expense lines,
                            ' because the try wraps the whole list. The next credit is still
                            ' processed.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & objCreditCardCredit.TxnID & ". " & strSqlUpdate & " " & ex.Message, gMyName, False)
                            ' The error is logged with the credit's TxnID, not the line's
                            ' TxnLineID, so the log does not show which line failed.
                            NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' This delete sits outside any Try. An exception from it is not caught in
                        ' this method and ends the whole call. It also runs without a cancel
                        ' check: with gCancel set, credits A (no expense lines) and B (with lines)
                        ' give a deleted stored set for A, and then B's check ends the method.
                        DeleteChildRecordFromDB("expenselineret", objCreditCardCredit.TxnID)
                    End If
                Next
                ' The item-line pass starts only after the expense pass has finished for every
                ' credit, or it never starts if that pass ended by cancel or by an uncaught delete
                ' failure.
                For Each objCreditCardCredit As CreditCardCredit In _CreditCardCreditList

                    ' Item lines follow the same rule as expense lines: they are replaced when
                    ' the incoming list is non-empty, and an empty list only deletes the stored
                    ' item lines.
                    If objCreditCardCredit.itemLineRetList.Count > 0 Then
                        Try
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                ' Exiting here also skips the item-group pass for every credit, so
                                ' stored group rows keep their previous state.
                                Exit Sub
                            End If
                            ' This delete works by the credit's TxnID and runs before the
                            ' item-group pass below. That group pass later deletes and inserts
                            ' further itemlineret rows of its own.
                            DeleteChildRecordFromDB("itemlineret", objCreditCardCredit.TxnID)
                            ' The status text changes from expense lines to item lines once per
                            ' credit with item lines. Listeners see it alternate only when credits
                            ' in the list differ in which line kinds they have.
                            RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                            Dim iRetItemCount As Long = 0
                            ' Progress restarts for each credit and counts only the item lines
                            ' directly under it, not the lines nested inside item groups.
                            Dim iRetItemTotal As Long = objCreditCardCredit.itemLineRetList.Count
                            For Each objItemLineRet As ItemLineRet In objCreditCardCredit.itemLineRetList
                                iRetItemCount += 1
                                RaiseEvent RecordEvent(iRetItemCount, iRetItemTotal)
                                strSqlValues = ""
                                strSqlInsert = ""
                                strSqlUpdate = "INSERT INTO itemlineret ( "

                                commandOracle = New Global.Oracle.ManagedDataAccess.Client.OracleCommand
                                With commandOracle
                                    .Parameters.Clear()

                                    If objItemLineRet.TxnLineID <> "" Then
                                        ' The item-line column blocks start with TxnLineID without
                                        ' a comma, matching the pattern of the expense lines.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", objItemLineRet.TxnLineID))
                                        strSqlInsert += "TxnLineID"
                                        strSqlValues += ":TxnLineID"
                                    End If
                                    If objItemLineRet.ItemRef_ListID <> "" Then
                                        ' ItemRef_ListID and ItemRef_FullName are written
                                        ' independently, so a line may carry one reference field
                                        ' without the other.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", objItemLineRet.ItemRef_ListID))
                                        strSqlInsert += ",ItemRef_ListID"
                                        strSqlValues += ",:ItemRef_ListID"
                                    End If
                                    If objItemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", objItemLineRet.ItemRef_FullName))
                                        strSqlInsert += ",ItemRef_FullName"
                                        strSqlValues += ",:ItemRef_FullName"
                                    End If
                                    If objItemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_ListID", objItemLineRet.SalesRepRef_ListID))
                                        strSqlInsert += ",SalesRepRef_ListID"
                                        strSqlValues += ",:SalesRepRef_ListID"
                                    End If
                                    If objItemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_FullName", objItemLineRet.SalesRepRef_FullName))
                                        strSqlInsert += ",SalesRepRef_FullName"
                                        strSqlValues += ",:SalesRepRef_FullName"
                                    End If
                                    If objItemLineRet.InvSiteRef_ListID <> "" Then
                                        ' The inventory site and site-location references follow
                                        ' the same independent ListID and FullName rule.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID", objItemLineRet.InvSiteRef_ListID))
                                        strSqlInsert += ",InvSiteRef_ListID"
                                        strSqlValues += ",:InvSiteRef_ListID"
                                    End If
                                    If objItemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName", objItemLineRet.InvSiteRef_FullName))
                                        strSqlInsert += ",InvSiteRef_FullName"
                                        strSqlValues += ",:InvSiteRef_FullName"
                                    End If
                                    If objItemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", objItemLineRet.InvSiteLocRef_ListID))
                                        strSqlInsert += ",InvSiteLocRef_ListID"
                                        strSqlValues += ",:InvSiteLocRef_ListID"
                                    End If
                                    If objItemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", objItemLineRet.InvSiteLocRef_FullName))
                                        strSqlInsert += ",InvSiteLocRef_FullName"
                                        strSqlValues += ",:InvSiteLocRef_FullName"
                                    End If
                                    If objItemLineRet.SerialNumber <> "" Then
                                        ' SerialNumber and LotNumber are stored as text exactly as
                                        ' received, with no format check.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SerialNumber", objItemLineRet.SerialNumber))
                                        strSqlInsert += ",SerialNumber"
                                        strSqlValues += ",:SerialNumber"
                                    End If
                                    If objItemLineRet.LotNumber <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("LotNumber", objItemLineRet.LotNumber))
                                        strSqlInsert += ",LotNumber"
                                        strSqlValues += ",:LotNumber"
                                    End If
                                    ' The Desc property is written to a column named Description.
                                    ' DESC is reserved in Oracle SQL, so it could not be used as
                                    ' an unquoted column name.
                                    If objItemLineRet.Desc <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Description", objItemLineRet.Desc))
                                        strSqlInsert += ",Description"
                                        strSqlValues += ",:Description"
                                    End If
                                    If objItemLineRet.Quantity <> "" Then
                                        ' Quantity, Cost and Amount go through Convert.ToDecimal.
                                        ' A value that does not parse throws, and this credit's
                                        ' remaining item lines are skipped.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(objItemLineRet.Quantity, System.Globalization.CultureInfo.InvariantCulture)))
                                        strSqlInsert += ",Quantity"
                                        strSqlValues += ",:Quantity"
                                    End If
                                    If objItemLineRet.UnitOfMeasure <> "" Then
                                        ' UnitOfMeasure is raw text. Quantity is converted
                                        ' separately above, and the two are not checked against
                                        ' each other here.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", objItemLineRet.UnitOfMeasure))
                                        strSqlInsert += ",UnitOfMeasure"
                                        strSqlValues += ",:UnitOfMeasure"
                                    End If
                                    If objItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", objItemLineRet.OverrideUOMSetRef_ListID))
                                        strSqlInsert += ",OverrideUOMSetRef_ListID"
                                        strSqlValues += ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If objItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", objItemLineRet.OverrideUOMSetRef_FullName))
                                        strSqlInsert += ",OverrideUOMSetRef_FullName"
                                        strSqlValues += ",:OverrideUOMSetRef_FullName"
                                    End If
                                    If objItemLineRet.Cost <> "" Then
                                        ' Cost is parsed with the invariant culture like Quantity
                                        ' and Amount, so "1,000.25" becomes 1000.25. Nothing here
                                        ' checks it against Quantity and Amount.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Cost", Convert.ToDecimal(objItemLineRet.Cost, System.Globalization.CultureInfo.InvariantCulture)))
                                        strSqlInsert += ",Cost"
                                        strSqlValues += ",:Cost"
                                    End If
                                    If objItemLineRet.Amount <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(objItemLineRet.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                                        strSqlInsert += ",Amount"
                                        strSqlValues += ",:Amount"
                                    End If
                                    If objItemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", objItemLineRet.CustomerRef_ListID))
                                        strSqlInsert += ",CustomerRef_ListID"
                                        strSqlValues += ",:CustomerRef_ListID"
                                    End If
                                    If objItemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", objItemLineRet.CustomerRef_FullName))
                                        strSqlInsert += ",CustomerRef_FullName"
                                        strSqlValues += ",:CustomerRef_FullName"
                                    End If
                                    If objItemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", objItemLineRet.ClassRef_ListID))
                                        strSqlInsert += ",ClassRef_ListID"
                                        strSqlValues += ",:ClassRef_ListID"
                                    End If
                                    If objItemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", objItemLineRet.ClassRef_FullName))
                                        strSqlInsert += ",ClassRef_FullName"
                                        strSqlValues += ",:ClassRef_FullName"
                                    End If
                                    If objItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", objItemLineRet.SalesTaxCodeRef_ListID))
                                        strSqlInsert += ",SalesTaxCodeRef_ListID"
                                        strSqlValues += ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If objItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", objItemLineRet.SalesTaxCodeRef_FullName))
                                        strSqlInsert += ",SalesTaxCodeRef_FullName"
                                        strSqlValues += ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If objItemLineRet.BillableStatus <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("BillableStatus", objItemLineRet.BillableStatus))
                                        strSqlInsert += ",BillableStatus"
                                        strSqlValues += ",:BillableStatus"
                                    End If
                                    ' LinkedTxnID and LinkedTxnLineID are written only when the
                                    ' source line carries them.
                                    If objItemLineRet.LinkedTxnID <> "" Then
                                        ' LinkedTxnID and LinkedTxnLineID are written
                                        ' independently, so either can be stored without the
                                        ' other.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("LinkedTxnID", objItemLineRet.LinkedTxnID))
                                        strSqlInsert += ",LinkedTxnID"
                                        strSqlValues += ",:LinkedTxnID"
                                    End If
                                    If objItemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("LinkedTxnLineID", objItemLineRet.LinkedTxnLineID))
                                        strSqlInsert += ",LinkedTxnLineID"
                                        strSqlValues += ",:LinkedTxnLineID"
                                    End If

                                    If objItemLineRet.CustomField1 <> "" Then
                                        ' The item line's custom fields are written in order 1 to
                                        ' 15, each only when non-empty, matching the expense
                                        ' lines.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", objItemLineRet.CustomField1))
                                        strSqlInsert += ",CustomField1"
                                        strSqlValues += ",:CustomField1"
                                    End If
                                    If objItemLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", objItemLineRet.CustomField2))
                                        strSqlInsert += ",CustomField2"
                                        strSqlValues += ",:CustomField2"
                                    End If
                                    If objItemLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", objItemLineRet.CustomField3))
                                        strSqlInsert += ",CustomField3"
                                        strSqlValues += ",:CustomField3"
                                    End If
                                    If objItemLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", objItemLineRet.CustomField4))
                                        strSqlInsert += ",CustomField4"
                                        strSqlValues += ",:CustomField4"
                                    End If
                                    If objItemLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", objItemLineRet.CustomField5))
                                        strSqlInsert += ",CustomField5"
                                        strSqlValues += ",:CustomField5"
                                    End If
                                    If objItemLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", objItemLineRet.CustomField6))
                                        strSqlInsert += ",CustomField6"
                                        strSqlValues += ",:CustomField6"
                                    End If
                                    If objItemLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", objItemLineRet.CustomField7))
                                        strSqlInsert += ",CustomField7"
                                        strSqlValues += ",:CustomField7"
                                    End If
                                    If objItemLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", objItemLineRet.CustomField8))
                                        strSqlInsert += ",CustomField8"
                                        strSqlValues += ",:CustomField8"
                                    End If
                                    If objItemLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", objItemLineRet.CustomField9))
                                        strSqlInsert += ",CustomField9"
                                        strSqlValues += ",:CustomField9"
                                    End If
                                    If objItemLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", objItemLineRet.CustomField10))
                                        strSqlInsert += ",CustomField10"
                                        strSqlValues += ",:CustomField10"
                                    End If
                                    If objItemLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", objItemLineRet.CustomField11))
                                        strSqlInsert += ",CustomField11"
                                        strSqlValues += ",:CustomField11"
                                    End If
                                    If objItemLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", objItemLineRet.CustomField12))
                                        strSqlInsert += ",CustomField12"
                                        strSqlValues += ",:CustomField12"
                                    End If
                                    If objItemLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", objItemLineRet.CustomField13))
                                        strSqlInsert += ",CustomField13"
                                        strSqlValues += ",:CustomField13"
                                    End If
                                    If objItemLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", objItemLineRet.CustomField14))
                                        strSqlInsert += ",CustomField14"
                                        strSqlValues += ",:CustomField14"
                                    End If
                                    If objItemLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", objItemLineRet.CustomField15))
                                        strSqlInsert += ",CustomField15"
                                        strSqlValues += ",:CustomField15"
                                    End If
                                    If objItemLineRet.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY is written only when non-empty, as in the
                                        ' expense lines, and the delete above does not use it.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", objItemLineRet.PARENT_IDKEY))
                                        strSqlInsert += ",PARENT_IDKEY"
                                        strSqlValues += ",:PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written only when it is non-empty.
                                    ' Lines directly under the credit normally leave it empty, so
                                    ' the column is omitted for them.
                                    If objItemLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", objItemLineRet.GroupPARENT_IDKEY))
                                        strSqlInsert += ",GroupPARENT_IDKEY"
                                        strSqlValues += ",:GroupPARENT_IDKEY"
                                    End If
                                    ' SeqNum is always present, as in the expense lines, so the
                                    ' insert never has an empty column list after TxnLineID.
                                    .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", objItemLineRet.SeqNum))
                                    strSqlInsert += ",SeqNum"
                                    strSqlValues += ",:SeqNum"

                                    ' Example: a line with TxnLineID, ItemRef_ListID and Quantity
                                    ' set gives "INSERT INTO itemlineret (
                                    ' TxnLineID,ItemRef_ListID,Quantity,SeqNum ) VALUES (
                                    ' :TxnLineID,:ItemRef_ListID,:Quantity,:SeqNum )", with four
                                    ' parameters in that order.
                                    strSqlUpdate += strSqlInsert & " ) VALUES ( " & strSqlValues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = strSqlUpdate
                                End With
                                commandOracle.ExecuteNonQuery()
                                ' The command is disposed after each item line, so every line runs
                                ' with a command of its own.
                                commandOracle.Dispose()
                            Next
                        Catch ex As Exception
                            ' As for expense lines, one failure ends this credit's item lines, and
                            ' the lines already inserted after the delete remain.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & objCreditCardCredit.TxnID & ". " & strSqlUpdate & " " & ex.Message, gMyName, False)
                            ' As in the other passes, the error is recorded under the credit's
                            ' TxnID. The logged statement is the item-line insert that was being
                            ' built or run.
                            NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' This delete is outside any Try, so an exception from it ends the method.
                        ' Like the expense case, it runs for credits with no item lines even after
                        ' a cancel, until a credit that has item lines reaches the check.
                        DeleteChildRecordFromDB("itemlineret", objCreditCardCredit.TxnID)
                    End If
                Next
                ' The group pass runs last. The credit-level item lines are already in place by
                ' then, and this pass adds the item lines nested in groups.
                For Each objCreditCardCredit As CreditCardCredit In _CreditCardCreditList

                    ' Item groups are replaced when the incoming list is non-empty. An empty list
                    ' only deletes the stored group rows and leaves their nested item lines
                    ' unchanged.
                    If objCreditCardCredit.itemGroupLineRetList.Count > 0 Then
                        Try
                            ' This is the last point in the method where a cancel is honoured for
                            ' a credit. Once a credit's groups start, all of its groups and their
                            ' nested lines are attempted.
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                ' Exiting here leaves item groups, and their nested lines,
                                ' unreplaced for this credit and for every later credit in the
                                ' list.
                                Exit Sub
                            End If
                            ' The stored group rows are removed by the credit's TxnID before any
                            ' group is inserted.
                            DeleteChildRecordFromDB("itemgrouplineret", objCreditCardCredit.TxnID)
                            ' "ItemGroupLine" is the status text for this pass. It is raised once
                            ' per credit with groups, after that credit's group delete.
                            RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                            Dim iRetItemGroupCount As Long = 0
                            ' Progress counts group lines only. The item lines nested in each
                            ' group raise no progress events.
                            Dim iRetItemGroupTotal As Long = objCreditCardCredit.itemGroupLineRetList.Count
                            For Each objItemGroupLineRet As ItemGroupLineRet In objCreditCardCredit.itemGroupLineRetList
                                iRetItemGroupCount += 1
                                ' Example: a credit with 2 groups of 3 nested lines each reports 1
                                ' of 2 and 2 of 2, and its 6 nested inserts report no progress.
                                RaiseEvent RecordEvent(iRetItemGroupCount, iRetItemGroupTotal)
                                strSqlValues = ""
                                strSqlInsert = ""
                                strSqlUpdate = "INSERT INTO itemgrouplineret ( "

                                commandOracle = New Global.Oracle.ManagedDataAccess.Client.OracleCommand
                                With commandOracle
                                    .Parameters.Clear()

                                    If objItemGroupLineRet.TxnLineID <> "" Then
                                        ' The group's TxnLineID is also the key passed to the
                                        ' delete of its nested item lines below, so it links the
                                        ' group row to the lines written under it.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", objItemGroupLineRet.TxnLineID))
                                        strSqlInsert += "TxnLineID"
                                        strSqlValues += ":TxnLineID"
                                    End If
                                    If objItemGroupLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", objItemGroupLineRet.ItemRef_ListID))
                                        strSqlInsert += ",ItemRef_ListID"
                                        strSqlValues += ",:ItemRef_ListID"
                                    End If
                                    If objItemGroupLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", objItemGroupLineRet.ItemRef_FullName))
                                        strSqlInsert += ",ItemRef_FullName"
                                        strSqlValues += ",:ItemRef_FullName"
                                    End If
                                    If objItemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                        ' A group row can carry both an ItemRef pair and an
                                        ' ItemGroupRef pair. Each of the four fields is written
                                        ' only when non-empty.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ItemGroupRef_ListID", objItemGroupLineRet.ItemGroupRef_ListID))
                                        strSqlInsert += ",ItemGroupRef_ListID"
                                        strSqlValues += ",:ItemGroupRef_ListID"
                                    End If
                                    If objItemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ItemGroupRef_FullName", objItemGroupLineRet.ItemGroupRef_FullName))
                                        strSqlInsert += ",ItemGroupRef_FullName"
                                        strSqlValues += ",:ItemGroupRef_FullName"
                                    End If
                                    ' As with item lines, Desc goes to the Description column.
                                    If objItemGroupLineRet.Desc <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Description", objItemGroupLineRet.Desc))
                                        strSqlInsert += ",Description"
                                        strSqlValues += ",:Description"
                                    End If
                                    If objItemGroupLineRet.Quantity <> "" Then
                                        ' Group Quantity uses the invariant decimal parse. A
                                        ' failure ends this credit's remaining groups, including
                                        ' their nested lines.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(objItemGroupLineRet.Quantity, System.Globalization.CultureInfo.InvariantCulture)))
                                        strSqlInsert += ",Quantity"
                                        strSqlValues += ",:Quantity"
                                    End If
                                    If objItemGroupLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", objItemGroupLineRet.UnitOfMeasure))
                                        strSqlInsert += ",UnitOfMeasure"
                                        strSqlValues += ",:UnitOfMeasure"
                                    End If
                                    If objItemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", objItemGroupLineRet.OverrideUOMSetRef_ListID))
                                        strSqlInsert += ",OverrideUOMSetRef_ListID"
                                        strSqlValues += ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If objItemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", objItemGroupLineRet.OverrideUOMSetRef_FullName))
                                        strSqlInsert += ",OverrideUOMSetRef_FullName"
                                        strSqlValues += ",:OverrideUOMSetRef_FullName"
                                    End If
                                    ' TotalAmount is converted to Decimal. A value that does not
                                    ' parse ends the rest of this credit's groups, including
                                    ' groups not yet reached.
                                    If objItemGroupLineRet.TotalAmount <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(objItemGroupLineRet.TotalAmount, System.Globalization.CultureInfo.InvariantCulture)))
                                        strSqlInsert += ",TotalAmount"
                                        strSqlValues += ",:TotalAmount"
                                    End If

                                    If objItemGroupLineRet.CustomField1 <> "" Then
                                        ' The group's custom fields follow the same order and
                                        ' emptiness rule as the custom fields of the line tables.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", objItemGroupLineRet.CustomField1))
                                        strSqlInsert += ",CustomField1"
                                        strSqlValues += ",:CustomField1"
                                    End If
                                    If objItemGroupLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", objItemGroupLineRet.CustomField2))
                                        strSqlInsert += ",CustomField2"
                                        strSqlValues += ",:CustomField2"
                                    End If
                                    If objItemGroupLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", objItemGroupLineRet.CustomField3))
                                        strSqlInsert += ",CustomField3"
                                        strSqlValues += ",:CustomField3"
                                    End If
                                    If objItemGroupLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", objItemGroupLineRet.CustomField4))
                                        strSqlInsert += ",CustomField4"
                                        strSqlValues += ",:CustomField4"
                                    End If
                                    If objItemGroupLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", objItemGroupLineRet.CustomField5))
                                        strSqlInsert += ",CustomField5"
                                        strSqlValues += ",:CustomField5"
                                    End If
                                    If objItemGroupLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", objItemGroupLineRet.CustomField6))
                                        strSqlInsert += ",CustomField6"
                                        strSqlValues += ",:CustomField6"
                                    End If
                                    If objItemGroupLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", objItemGroupLineRet.CustomField7))
                                        strSqlInsert += ",CustomField7"
                                        strSqlValues += ",:CustomField7"
                                    End If
                                    If objItemGroupLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", objItemGroupLineRet.CustomField8))
                                        strSqlInsert += ",CustomField8"
                                        strSqlValues += ",:CustomField8"
                                    End If
                                    If objItemGroupLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", objItemGroupLineRet.CustomField9))
                                        strSqlInsert += ",CustomField9"
                                        strSqlValues += ",:CustomField9"
                                    End If
                                    If objItemGroupLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", objItemGroupLineRet.CustomField10))
                                        strSqlInsert += ",CustomField10"
                                        strSqlValues += ",:CustomField10"
                                    End If
                                    If objItemGroupLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", objItemGroupLineRet.CustomField11))
                                        strSqlInsert += ",CustomField11"
                                        strSqlValues += ",:CustomField11"
                                    End If
                                    If objItemGroupLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", objItemGroupLineRet.CustomField12))
                                        strSqlInsert += ",CustomField12"
                                        strSqlValues += ",:CustomField12"
                                    End If
                                    If objItemGroupLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", objItemGroupLineRet.CustomField13))
                                        strSqlInsert += ",CustomField13"
                                        strSqlValues += ",:CustomField13"
                                    End If
                                    If objItemGroupLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", objItemGroupLineRet.CustomField14))
                                        strSqlInsert += ",CustomField14"
                                        strSqlValues += ",:CustomField14"
                                    End If
                                    If objItemGroupLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", objItemGroupLineRet.CustomField15))
                                        strSqlInsert += ",CustomField15"
                                        strSqlValues += ",:CustomField15"
                                    End If
                                    If objItemGroupLineRet.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY on the group row is written only when
                                        ' non-empty. The group delete above is keyed on the
                                        ' credit's TxnID, not on this value.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", objItemGroupLineRet.PARENT_IDKEY))
                                        strSqlInsert += ",PARENT_IDKEY"
                                        strSqlValues += ",:PARENT_IDKEY"
                                    End If
                                    ' SeqNum is added unconditionally, as in the other line
                                    ' tables.
                                    .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", objItemGroupLineRet.SeqNum))
                                    strSqlInsert += ",SeqNum"
                                    strSqlValues += ",:SeqNum"

                                    ' Example: a group with TxnLineID, ItemGroupRef_ListID and
                                    ' TotalAmount set gives "INSERT INTO itemgrouplineret (
                                    ' TxnLineID,ItemGroupRef_ListID,TotalAmount,SeqNum ) VALUES (
                                    ' :TxnLineID,:ItemGroupRef_ListID,:TotalAmount,:SeqNum )".
                                    strSqlUpdate += strSqlInsert & " ) VALUES ( " & strSqlValues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = strSqlUpdate
                                End With
                                ' The group row is written before its nested item lines, so each
                                ' group exists in itemgrouplineret before its own lines are
                                ' replaced.
                                commandOracle.ExecuteNonQuery()
                                ' The group's command is disposed before the nested delete and
                                ' inserts, and commandOracle is then reused for each nested line.
                                commandOracle.Dispose()

                                ' The nested item lines are cleared using the group line's
                                ' TxnLineID, not the credit's TxnID. This runs for every group,
                                ' even when the group's itemLineRetList is empty, so a group that
                                ' arrives with no lines ends up with none stored under that key.
                                DeleteChildRecordFromDB("itemlineret", objItemGroupLineRet.TxnLineID)
                                ' The nested lines are inserted with the same column rules as the
                                ' credit-level item lines, including GroupPARENT_IDKEY when it is
                                ' set. No cancel check and no progress event happen inside this
                                ' loop.
                                For Each objItemLineRet As ItemLineRet In objItemGroupLineRet.itemLineRetList
                                    ' The lists are reset for each nested line, because the same
                                    ' variables were just used for the group insert.
                                    strSqlValues = ""
                                    strSqlInsert = ""
                                    strSqlUpdate = "INSERT INTO itemlineret ( "

                                    commandOracle = New Global.Oracle.ManagedDataAccess.Client.OracleCommand
                                    With commandOracle
                                        .Parameters.Clear()

                                        ' This block repeats the credit-level item-line columns in
                                        ' the same order and with the same rules. A column added
                                        ' to one copy must be added to the other for both kinds of
                                        ' itemlineret row to carry it.
                                        If objItemLineRet.TxnLineID <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", objItemLineRet.TxnLineID))
                                            strSqlInsert += "TxnLineID"
                                            strSqlValues += ":TxnLineID"
                                        End If
                                        If objItemLineRet.ItemRef_ListID <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", objItemLineRet.ItemRef_ListID))
                                            strSqlInsert += ",ItemRef_ListID"
                                            strSqlValues += ",:ItemRef_ListID"
                                        End If
                                        If objItemLineRet.ItemRef_FullName <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", objItemLineRet.ItemRef_FullName))
                                            strSqlInsert += ",ItemRef_FullName"
                                            strSqlValues += ",:ItemRef_FullName"
                                        End If
                                        If objItemLineRet.SalesRepRef_ListID <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_ListID", objItemLineRet.SalesRepRef_ListID))
                                            strSqlInsert += ",SalesRepRef_ListID"
                                            strSqlValues += ",:SalesRepRef_ListID"
                                        End If
                                        If objItemLineRet.SalesRepRef_FullName <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_FullName", objItemLineRet.SalesRepRef_FullName))
                                            strSqlInsert += ",SalesRepRef_FullName"
                                            strSqlValues += ",:SalesRepRef_FullName"
                                        End If
                                        If objItemLineRet.InvSiteRef_ListID <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID", objItemLineRet.InvSiteRef_ListID))
                                            strSqlInsert += ",InvSiteRef_ListID"
                                            strSqlValues += ",:InvSiteRef_ListID"
                                        End If
                                        If objItemLineRet.InvSiteRef_FullName <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName", objItemLineRet.InvSiteRef_FullName))
                                            strSqlInsert += ",InvSiteRef_FullName"
                                            strSqlValues += ",:InvSiteRef_FullName"
                                        End If
                                        If objItemLineRet.InvSiteLocRef_ListID <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", objItemLineRet.InvSiteLocRef_ListID))
                                            strSqlInsert += ",InvSiteLocRef_ListID"
                                            strSqlValues += ",:InvSiteLocRef_ListID"
                                        End If
                                        If objItemLineRet.InvSiteLocRef_FullName <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", objItemLineRet.InvSiteLocRef_FullName))
                                            strSqlInsert += ",InvSiteLocRef_FullName"
                                            strSqlValues += ",:InvSiteLocRef_FullName"
                                        End If
                                        If objItemLineRet.SerialNumber <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SerialNumber", objItemLineRet.SerialNumber))
                                            strSqlInsert += ",SerialNumber"
                                            strSqlValues += ",:SerialNumber"
                                        End If
                                        If objItemLineRet.LotNumber <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("LotNumber", objItemLineRet.LotNumber))
                                            strSqlInsert += ",LotNumber"
                                            strSqlValues += ",:LotNumber"
                                        End If
                                        ' The Desc property maps to the Description column here
                                        ' too.
                                        If objItemLineRet.Desc <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Description", objItemLineRet.Desc))
                                            strSqlInsert += ",Description"
                                            strSqlValues += ",:Description"
                                        End If
                                        If objItemLineRet.Quantity <> "" Then
                                            ' Nested Quantity, Cost and Amount use the invariant
                                            ' parse. A failure here abandons the rest of this
                                            ' group's lines and every later group of the credit.
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(objItemLineRet.Quantity, System.Globalization.CultureInfo.InvariantCulture)))
                                            strSqlInsert += ",Quantity"
                                            strSqlValues += ",:Quantity"
                                        End If
                                        If objItemLineRet.UnitOfMeasure <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", objItemLineRet.UnitOfMeasure))
                                            strSqlInsert += ",UnitOfMeasure"
                                            strSqlValues += ",:UnitOfMeasure"
                                        End If
                                        If objItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", objItemLineRet.OverrideUOMSetRef_ListID))
                                            strSqlInsert += ",OverrideUOMSetRef_ListID"
                                            strSqlValues += ",:OverrideUOMSetRef_ListID"
                                        End If
                                        If objItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", objItemLineRet.OverrideUOMSetRef_FullName))
                                            strSqlInsert += ",OverrideUOMSetRef_FullName"
                                            strSqlValues += ",:OverrideUOMSetRef_FullName"
                                        End If
                                        If objItemLineRet.Cost <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Cost", Convert.ToDecimal(objItemLineRet.Cost, System.Globalization.CultureInfo.InvariantCulture)))
                                            strSqlInsert += ",Cost"
                                            strSqlValues += ",:Cost"
                                        End If
                                        If objItemLineRet.Amount <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(objItemLineRet.Amount, System.Globalization.CultureInfo.InvariantCulture)))
                                            strSqlInsert += ",Amount"
                                            strSqlValues += ",:Amount"
                                        End If
                                        If objItemLineRet.CustomerRef_ListID <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", objItemLineRet.CustomerRef_ListID))
                                            strSqlInsert += ",CustomerRef_ListID"
                                            strSqlValues += ",:CustomerRef_ListID"
                                        End If
                                        If objItemLineRet.CustomerRef_FullName <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", objItemLineRet.CustomerRef_FullName))
                                            strSqlInsert += ",CustomerRef_FullName"
                                            strSqlValues += ",:CustomerRef_FullName"
                                        End If
                                        If objItemLineRet.ClassRef_ListID <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", objItemLineRet.ClassRef_ListID))
                                            strSqlInsert += ",ClassRef_ListID"
                                            strSqlValues += ",:ClassRef_ListID"
                                        End If
                                        If objItemLineRet.ClassRef_FullName <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", objItemLineRet.ClassRef_FullName))
                                            strSqlInsert += ",ClassRef_FullName"
                                            strSqlValues += ",:ClassRef_FullName"
                                        End If
                                        If objItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", objItemLineRet.SalesTaxCodeRef_ListID))
                                            strSqlInsert += ",SalesTaxCodeRef_ListID"
                                            strSqlValues += ",:SalesTaxCodeRef_ListID"
                                        End If
                                        If objItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", objItemLineRet.SalesTaxCodeRef_FullName))
                                            strSqlInsert += ",SalesTaxCodeRef_FullName"
                                            strSqlValues += ",:SalesTaxCodeRef_FullName"
                                        End If
                                        If objItemLineRet.BillableStatus <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("BillableStatus", objItemLineRet.BillableStatus))
                                            strSqlInsert += ",BillableStatus"
                                            strSqlValues += ",:BillableStatus"
                                        End If
                                        If objItemLineRet.LinkedTxnID <> "" Then
                                            ' Linked-transaction fields on nested lines are
                                            ' written only when present, as for lines directly
                                            ' under the credit.
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("LinkedTxnID", objItemLineRet.LinkedTxnID))
                                            strSqlInsert += ",LinkedTxnID"
                                            strSqlValues += ",:LinkedTxnID"
                                        End If
                                        If objItemLineRet.LinkedTxnLineID <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("LinkedTxnLineID", objItemLineRet.LinkedTxnLineID))
                                            strSqlInsert += ",LinkedTxnLineID"
                                            strSqlValues += ",:LinkedTxnLineID"
                                        End If

                                        If objItemLineRet.CustomField1 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", objItemLineRet.CustomField1))
                                            strSqlInsert += ",CustomField1"
                                            strSqlValues += ",:CustomField1"
                                        End If
                                        If objItemLineRet.CustomField2 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", objItemLineRet.CustomField2))
                                            strSqlInsert += ",CustomField2"
                                            strSqlValues += ",:CustomField2"
                                        End If
                                        If objItemLineRet.CustomField3 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", objItemLineRet.CustomField3))
                                            strSqlInsert += ",CustomField3"
                                            strSqlValues += ",:CustomField3"
                                        End If
                                        If objItemLineRet.CustomField4 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", objItemLineRet.CustomField4))
                                            strSqlInsert += ",CustomField4"
                                            strSqlValues += ",:CustomField4"
                                        End If
                                        If objItemLineRet.CustomField5 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", objItemLineRet.CustomField5))
                                            strSqlInsert += ",CustomField5"
                                            strSqlValues += ",:CustomField5"
                                        End If
                                        If objItemLineRet.CustomField6 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", objItemLineRet.CustomField6))
                                            strSqlInsert += ",CustomField6"
                                            strSqlValues += ",:CustomField6"
                                        End If
                                        If objItemLineRet.CustomField7 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", objItemLineRet.CustomField7))
                                            strSqlInsert += ",CustomField7"
                                            strSqlValues += ",:CustomField7"
                                        End If
                                        If objItemLineRet.CustomField8 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", objItemLineRet.CustomField8))
                                            strSqlInsert += ",CustomField8"
                                            strSqlValues += ",:CustomField8"
                                        End If
                                        If objItemLineRet.CustomField9 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", objItemLineRet.CustomField9))
                                            strSqlInsert += ",CustomField9"
                                            strSqlValues += ",:CustomField9"
                                        End If
                                        If objItemLineRet.CustomField10 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", objItemLineRet.CustomField10))
                                            strSqlInsert += ",CustomField10"
                                            strSqlValues += ",:CustomField10"
                                        End If
                                        If objItemLineRet.CustomField11 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", objItemLineRet.CustomField11))
                                            strSqlInsert += ",CustomField11"
                                            strSqlValues += ",:CustomField11"
                                        End If
                                        If objItemLineRet.CustomField12 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", objItemLineRet.CustomField12))
                                            strSqlInsert += ",CustomField12"
                                            strSqlValues += ",:CustomField12"
                                        End If
                                        If objItemLineRet.CustomField13 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", objItemLineRet.CustomField13))
                                            strSqlInsert += ",CustomField13"
                                            strSqlValues += ",:CustomField13"
                                        End If
                                        If objItemLineRet.CustomField14 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", objItemLineRet.CustomField14))
                                            strSqlInsert += ",CustomField14"
                                            strSqlValues += ",:CustomField14"
                                        End If
                                        If objItemLineRet.CustomField15 <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", objItemLineRet.CustomField15))
                                            strSqlInsert += ",CustomField15"
                                            strSqlValues += ",:CustomField15"
                                        End If
                                        If objItemLineRet.PARENT_IDKEY <> "" Then
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", objItemLineRet.PARENT_IDKEY))
                                            strSqlInsert += ",PARENT_IDKEY"
                                            strSqlValues += ",:PARENT_IDKEY"
                                        End If
                                        If objItemLineRet.GroupPARENT_IDKEY <> "" Then
                                            ' For nested lines, GroupPARENT_IDKEY comes from the
                                            ' line object itself. Nothing here copies it from the
                                            ' group, so it is stored only if the source already
                                            ' set it.
                                            .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", objItemLineRet.GroupPARENT_IDKEY))
                                            strSqlInsert += ",GroupPARENT_IDKEY"
                                            strSqlValues += ",:GroupPARENT_IDKEY"
                                        End If
                                        ' SeqNum is always present, so a nested line with only
                                        ' TxnLineID still produces a valid two-column insert.
                                        .Parameters.Add(New Global.Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", objItemLineRet.SeqNum))
                                        strSqlInsert += ",SeqNum"
                                        strSqlValues += ",:SeqNum"

                                        ' The column list, the placeholder list and the parameter
                                        ' order all match, as positional binding requires.
                                        strSqlUpdate += strSqlInsert & " ) VALUES ( " & strSqlValues & " )"
                                        .Connection = oConnOracle
                                        .CommandType = CommandType.Text
                                        .CommandText = strSqlUpdate
                                    End With
                                    commandOracle.ExecuteNonQuery()
                                    ' Each nested line's command is disposed before the next line.
                                    ' After the last nested line, the loop moves on to the next
                                    ' group, which builds a new group command.
                                    commandOracle.Dispose()
                                Next

                            Next
                        Catch ex As Exception
                            ' A failure in a group or in one of its nested lines ends all
                            ' remaining groups of this credit. The groups and lines already
                            ' written after the deletes remain. The logged statement is the last
                            ' one built, which may belong to a nested item line rather than to the
                            ' group.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & objCreditCardCredit.TxnID & ". " & strSqlUpdate & " " & ex.Message, gMyName, False)
                            ' NewError records the failure under TableNameQB, the same as the
                            ' header and the other line tables, so an error entry does not show
                            ' which line table failed.
                            NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' This delete is outside any Try, so an exception from it ends the method.
                        ' It removes stored group rows only, and the nested item lines written
                        ' under those groups' TxnLineIDs stay as they are.
                        DeleteChildRecordFromDB("itemgrouplineret", objCreditCardCredit.TxnID)
                    End If
                Next
            End If

    End Sub
#End Region

#End Region

End Class
