' Writes a batch of vendor credits into Oracle over the shared connection oConnOracle. It writes
' each credit's header row and then, when gSupportSubTablesPopulate is set, its linked
' transactions, expense lines, item lines and item group lines. A header is updated when a count
' by TxnID finds it and inserted otherwise, while each child table is rewritten per credit by
' deleting through DeleteChildRecordFromDB and inserting the list again. Statements are built
' field by field and name only non-empty values. Progress, cancellation and failures go through
' class events, the global gCancel flag, glog and NewError, and a failing credit is logged without
' stopping the batch.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class VendorCredits


    ''' <summary>
    ''' Runs one header pass over the list, then up to four child passes, each a fresh loop over the
    ''' same list, so all headers are written before any child row. Every pass checks gCancel and
    ''' leaves the whole method with Return when it is set, which skips the later passes too. The
    ''' method returns nothing; its effects are the rows it writes, the events it raises and the
    ''' global counters it increases. An empty list runs no statements in any pass.
    ''' </summary>
    Private Sub OraclePopulate(_vendorCreditList As List(Of VendorCredit))
        ' Holds the text of the existence query. It is set only on credits where the count
        ' actually runs.
        Dim vQuery As String = ""
        ' Holds the SQL for whichever statement is current: header update, header insert or child
        ' insert. Each Catch writes it into the log, so the message shows the statement text with
        ' placeholders such as :Memo but not the bound values. When the count query fails, it
        ' still holds the empty string set at the start of that credit.
        Dim vInsertQuery As String = ""
        ' Comma-separated column list for an insert, built in step with vValues. The first field
        ' of each table is appended without a leading comma and every later one with one, so the
        ' two lists stay aligned column for placeholder, for example "TxnID,Memo" beside
        ' ":TxnID,:Memo".
        Dim vParamaters As String = ""
        Dim vValues As String = ""
        ' Declared as Object because it receives the result of ExecuteScalar directly, so the
        ' later test vCount > 0 is resolved at run time on whatever numeric type the provider
        ' returns. It starts at 0, so a credit reached before any count has run takes the insert
        ' branch.
        Dim vCount As Object = 0

        ' Each credit gets its own Try, so a conversion error or a database error on one credit is
        ' logged and the loop carries on with the next. That credit's header is then neither
        ' updated nor inserted by this call.
        For Each vCredit In _vendorCreditList
            Try
                ' Cancellation is polled once per credit, before any work on it. Raising
                ' CancelEvent and returning stops the header pass and also skips every child pass
                ' below, so the child rows of credits already written are not refreshed in this
                ' call.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                Else
                    ' gRecordSent rises before the write is attempted, so it counts credits
                    ' reached, including ones whose write then fails. It is shared state that is
                    ' not reset here, and it is reported against gtotalRecord as progress.
                    gRecordSent += 1
                    ' Cleared so that a failure in the count query logs an empty statement rather
                    ' than the previous credit's SQL.
                    vInsertQuery = ""
                    ' StatusEvent carries a label for the table being written, and RecordEvent
                    ' carries the position in the batch, for example 3 of 10 once the third credit
                    ' has raised the counter.
                    RaiseEvent StatusEvent("Sending to database: VendorCredit")
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' The lookup runs only when gSupportUserDataField is set, gAppendData is
                    ' empty or a refresh is writing. When none holds, no query runs and vCount keeps the value it
                    ' already has.
                    If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                        ' The count is keyed on TxnID alone, and any result above zero selects the
                        ' update branch. If several rows share one TxnID, the UPDATE below,
                        ' filtered by the same TxnID, changes all of them alike.
                        vQuery = "SELECT COUNT(*) FROM vendorcredit WHERE TxnID = :TxnID"
                        ' commandOracle is a class-level field that every statement in this method
                        ' reuses. Each use builds a new command and disposes it after execution,
                        ' and the Catch blocks dispose whatever the field holds when a step
                        ' throws.
                        commandOracle = New OracleCommand(vQuery, oConnOracle)
                        commandOracle.Parameters.Add(New OracleParameter("TxnID", vCredit.TxnID))
                        ' ExecuteScalar returns the first column of the first row, here the number
                        ' of rows that match the TxnID.
                        vCount = commandOracle.ExecuteScalar()
                        commandOracle.Dispose()
                    End If
                    ' A count of 1 or more takes the update branch and 0 takes the insert branch.
                    ' Comparing an Object operand with > relies on late binding, which compiles
                    ' only with Option Strict off for this file.
                    If vCount > 0 Then
                        ' The prefix is "UPDATE vendorcredit Set " with exactly one space on each
                        ' side of Set. The Replace further down matches that exact text followed
                        ' by a comma, so changing the spacing or case here would leave a leading
                        ' comma in the SET list.
                        vInsertQuery = "UPDATE vendorcredit" & " Set "
                        commandOracle = New OracleCommand
                        With commandOracle
                            ' The command is new, so Clear has nothing to remove. What matters is
                            ' the order of the Add calls below: OracleCommand binds by position
                            ' unless BindByName is True, which this method does not set, so each
                            ' parameter must be added in the same order as its placeholder appears
                            ' in the text.
                            .Parameters.Clear()
                            ' TimeCreated is the only update column appended without a leading
                            ' comma. When it is empty, the first column that is present starts
                            ' with a comma, and the Replace after LSData removes it.
                            If vCredit.TimeCreated <> "" Then
                                ' Convert.ToDateTime without a format provider reads the text with
                                ' the current culture of the thread, unlike the decimal fields,
                                ' which use the invariant culture. Text it cannot read throws, and
                                ' the credit goes to the Catch.
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(vCredit.TimeCreated)))
                                vInsertQuery = vInsertQuery & "TimeCreated=:TimeCreated"
                            End If
                            ' From here on, each present field adds ",Column=:Column" and its
                            ' parameter in the same step. An empty or Nothing value adds neither,
                            ' because in Visual Basic a Nothing string compares equal to "". A
                            ' skipped field leaves the stored column as it was.
                            If vCredit.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(vCredit.TimeModified)))
                                vInsertQuery = vInsertQuery & ",TimeModified=:TimeModified"
                            End If
                            ' EditSequence, like the other text fields, goes to Oracle as the
                            ' string it holds, with no conversion.
                            If vCredit.EditSequence <> "" Then
                                .Parameters.Add(New OracleParameter("EditSequence", vCredit.EditSequence))
                                vInsertQuery = vInsertQuery & ",EditSequence=:EditSequence"
                            End If

                            ' TxnNumber is sent as the string it holds, with no parsing here, so
                            ' text that is not a number is not caught by this method.
                            If vCredit.TxnNumber <> "" Then
                                .Parameters.Add(New OracleParameter("TxnNumber", vCredit.TxnNumber))
                                vInsertQuery = vInsertQuery & ",TxnNumber=:TxnNumber"
                            End If
                            ' Reference fields come in pairs of a list ID and a full name, and
                            ' each half is written independently. A credit carrying only one of
                            ' the two updates only that column.
                            If vCredit.VendorRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("VendorRef_ListID", vCredit.VendorRef_ListID))
                                vInsertQuery = vInsertQuery & ",VendorRef_ListID=:VendorRef_ListID"
                            End If
                            If vCredit.VendorRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("VendorRef_FullName", vCredit.VendorRef_FullName))
                                vInsertQuery = vInsertQuery & ",VendorRef_FullName=:VendorRef_FullName"
                            End If
                            If vCredit.APAccountRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("APAccountRef_ListID", vCredit.APAccountRef_ListID))
                                vInsertQuery = vInsertQuery & ",APAccountRef_ListID=:APAccountRef_ListID"
                            End If
                            If vCredit.APAccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("APAccountRef_FullName", vCredit.APAccountRef_FullName))
                                vInsertQuery = vInsertQuery & ",APAccountRef_FullName=:APAccountRef_FullName"
                            End If
                            ' IsTaxIncluded is passed as its text, not as a Boolean, so the column
                            ' receives whatever spelling the credit holds.
                            If vCredit.IsTaxIncluded <> "" Then
                                .Parameters.Add(New OracleParameter("IsTaxIncluded", vCredit.IsTaxIncluded))
                                vInsertQuery = vInsertQuery & ",IsTaxIncluded=:IsTaxIncluded"
                            End If
                            If vCredit.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", vCredit.SalesTaxCodeRef_ListID))
                                vInsertQuery = vInsertQuery & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                            End If
                            If vCredit.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", vCredit.SalesTaxCodeRef_FullName))
                                vInsertQuery = vInsertQuery & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                            End If
                            ' TxnDate uses the same current-culture parsing as the two timestamps
                            ' above.
                            If vCredit.TxnDate <> "" Then
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(vCredit.TxnDate)))
                                vInsertQuery = vInsertQuery & ",TxnDate=:TxnDate"
                            End If
                            If vCredit.CreditAmount <> "" Then
                                ' Convert.ToDecimal parses with the invariant culture, so
                                ' "150.25" becomes 150.25 whatever the number format of the
                                ' machine running this code.
                                .Parameters.Add(New OracleParameter("CreditAmount", Convert.ToDecimal(vCredit.CreditAmount, Globalization.CultureInfo.InvariantCulture)))
                                vInsertQuery = vInsertQuery & ",CreditAmount=:CreditAmount"
                            End If
                            ' The currency fields follow the reference-pair rule: ListID and
                            ' FullName are each written only when present.
                            If vCredit.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID", vCredit.CurrencyRef_ListID))
                                vInsertQuery = vInsertQuery & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                            End If
                            If vCredit.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName", vCredit.CurrencyRef_FullName))
                                vInsertQuery = vInsertQuery & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                            End If
                            ' ExchangeRate gets the same invariant-culture decimal parsing, so
                            ' "1.25" becomes 1.25. Text with letters throws FormatException and
                            ' sends the credit to the Catch before the update runs.
                            If vCredit.ExchangeRate <> "" Then
                                .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(vCredit.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                                vInsertQuery = vInsertQuery & ",ExchangeRate=:ExchangeRate"
                            End If
                            ' The home-currency amount is parsed on its own and not checked
                            ' against CreditAmount times ExchangeRate; each value is stored as
                            ' given.
                            If vCredit.CreditAmountInHomeCurrency <> "" Then
                                .Parameters.Add(New OracleParameter("CreditAmountInHomeCurrency", Convert.ToDecimal(vCredit.CreditAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                vInsertQuery = vInsertQuery & ",CreditAmountInHomeCurrency=:CreditAmountInHomeCurrency"
                            End If
                            ' RefNumber and Memo are plain text and are sent unchanged, including
                            ' any leading or trailing spaces.
                            If vCredit.RefNumber <> "" Then
                                .Parameters.Add(New OracleParameter("RefNumber", vCredit.RefNumber))
                                vInsertQuery = vInsertQuery & ",RefNumber=:RefNumber"
                            End If
                            If vCredit.Memo <> "" Then
                                .Parameters.Add(New OracleParameter("Memo", vCredit.Memo))
                                vInsertQuery = vInsertQuery & ",Memo=:Memo"
                            End If
                            ' OpenAmount also parses with the invariant culture. "0" is not empty,
                            ' so a zero balance is still written and overwrites the stored value.
                            If vCredit.OpenAmount <> "" Then
                                .Parameters.Add(New OracleParameter("OpenAmount", Convert.ToDecimal(vCredit.OpenAmount, Globalization.CultureInfo.InvariantCulture)))
                                vInsertQuery = vInsertQuery & ",OpenAmount=:OpenAmount"
                            End If
                            ' ExternalGUID is stored as text, and this method makes no format
                            ' check on it.
                            If vCredit.ExternalGUID <> "" Then
                                .Parameters.Add(New OracleParameter("ExternalGUID", vCredit.ExternalGUID))
                                vInsertQuery = vInsertQuery & ",ExternalGUID=:ExternalGUID"
                            End If

                            ' LSData is always set, to an empty string, so every update has at
                            ' least one SET item even when every optional field above is empty.
                            ' The text at this point ends with ",LSData=:LSData".
                            .Parameters.Add(New OracleParameter("LSData", ""))
                            vInsertQuery = vInsertQuery & ",LSData=:LSData"
                            ' Worked example: with TimeCreated empty and TimeModified and Memo
                            ' present, the text is "UPDATE vendorcredit Set
                            ' ,TimeModified=:TimeModified,Memo=:Memo,LSData=:LSData", and this
                            ' Replace turns it into "UPDATE vendorcredit Set
                            ' TimeModified=:TimeModified,Memo=:Memo,LSData=:LSData". With nothing
                            ' but LSData, it gives "UPDATE vendorcredit Set LSData=:LSData". When
                            ' TimeCreated is present, no comma follows Set and the Replace changes
                            ' nothing.
                            vInsertQuery = vInsertQuery.Replace("UPDATE vendorcredit Set ,", "UPDATE vendorcredit Set ")

                            ' UserData is appended after the Replace, so it always keeps its
                            ' leading comma, and LSData always comes before it. An empty UserData
                            ' leaves the stored value as it was, unlike LSData, which is cleared
                            ' on every update.
                            If vCredit.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", vCredit.UserData))
                                vInsertQuery = vInsertQuery & ",UserData=:UserData"
                            End If

                            ' TxnID is added last because :TxnID is the last placeholder in the
                            ' text. If(x, "") passes an empty string in place of Nothing.
                            .Parameters.Add(New OracleParameter("TxnID", If(vCredit.TxnID, "")))
                            vInsertQuery = vInsertQuery & " WHERE TxnID=:TxnID"
                            ' Connection, command type and text are set only after all the
                            ' parameters exist, because the text is complete only once the last
                            ' field has been appended.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = vInsertQuery
                        End With

                        ' The row count from ExecuteNonQuery is not read, so the update counter
                        ' below rises whenever no exception is thrown, whether or not the WHERE
                        ' matched a row.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' gRowsUpdated and gRowsAdded are global tallies of successful header
                        ' writes. Failures show up only through glog and NewError.
                        GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                    Else
                        ' Both lists are reset for each credit because they are declared once for
                        ' the whole method and reused by every insert, including the child inserts
                        ' below.
                        vParamaters = ""
                        vValues = ""
                        ' The prefix ends in "( " and the closing step adds " ) VALUES ( ", so a
                        ' credit with only TxnID yields "INSERT INTO vendorcredit ( TxnID ) VALUES
                        ' ( :TxnID )".
                        vInsertQuery = "INSERT INTO vendorcredit (" & " "
                        commandOracle = New OracleCommand
                        With commandOracle
                            .Parameters.Clear()
                            ' TxnID opens the insert column list and is the only column appended
                            ' without a comma in front; every other column is appended with one.
                            If vCredit.TxnID <> "" Then
                                .Parameters.Add(New OracleParameter("TxnID", vCredit.TxnID))
                                vParamaters = vParamaters & "TxnID"
                                vValues = vValues & ":TxnID"
                            End If
                            ' The insert columns follow the same order and the same skip rule as
                            ' the update. Each block appends its column, its placeholder and its
                            ' parameter together, which keeps positional binding aligned even if
                            ' blocks are moved or added.
                            If vCredit.TimeCreated <> "" Then
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(vCredit.TimeCreated)))
                                vParamaters = vParamaters & ",TimeCreated"
                                vValues = vValues & ",:TimeCreated"
                            End If
                            If vCredit.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(vCredit.TimeModified)))
                                vParamaters = vParamaters & ",TimeModified"
                                vValues = vValues & ",:TimeModified"
                            End If
                            If vCredit.EditSequence <> "" Then
                                .Parameters.Add(New OracleParameter("EditSequence", vCredit.EditSequence))
                                vParamaters = vParamaters & ",EditSequence"
                                vValues = vValues & ",:EditSequence"
                            End If
                            If vCredit.TxnNumber <> "" Then
                                .Parameters.Add(New OracleParameter("TxnNumber", vCredit.TxnNumber))
                                vParamaters = vParamaters & ",TxnNumber"
                                vValues = vValues & ",:TxnNumber"
                            End If
                            If vCredit.VendorRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("VendorRef_ListID", vCredit.VendorRef_ListID))
                                vParamaters = vParamaters & ",VendorRef_ListID"
                                vValues = vValues & ",:VendorRef_ListID"
                            End If
                            If vCredit.VendorRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("VendorRef_FullName", vCredit.VendorRef_FullName))
                                vParamaters = vParamaters & ",VendorRef_FullName"
                                vValues = vValues & ",:VendorRef_FullName"
                            End If
                            If vCredit.APAccountRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("APAccountRef_ListID", vCredit.APAccountRef_ListID))
                                vParamaters = vParamaters & ",APAccountRef_ListID"
                                vValues = vValues & ",:APAccountRef_ListID"
                            End If
                            If vCredit.APAccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("APAccountRef_FullName", vCredit.APAccountRef_FullName))
                                vParamaters = vParamaters & ",APAccountRef_FullName"
                                vValues = vValues & ",:APAccountRef_FullName"
                            End If
                            ' IsTaxIncluded again goes in as text.
                            If vCredit.IsTaxIncluded <> "" Then
                                .Parameters.Add(New OracleParameter("IsTaxIncluded", vCredit.IsTaxIncluded))
                                vParamaters = vParamaters & ",IsTaxIncluded"
                                vValues = vValues & ",:IsTaxIncluded"
                            End If
                            If vCredit.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", vCredit.SalesTaxCodeRef_ListID))
                                vParamaters = vParamaters & ",SalesTaxCodeRef_ListID"
                                vValues = vValues & ",:SalesTaxCodeRef_ListID"
                            End If
                            If vCredit.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", vCredit.SalesTaxCodeRef_FullName))
                                vParamaters = vParamaters & ",SalesTaxCodeRef_FullName"
                                vValues = vValues & ",:SalesTaxCodeRef_FullName"
                            End If
                            If vCredit.TxnDate <> "" Then
                                ' Dates parse with the current culture here as in the update, so
                                ' on one machine both branches read the same text as the same
                                ' value.
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(vCredit.TxnDate)))
                                vParamaters = vParamaters & ",TxnDate"
                                vValues = vValues & ",:TxnDate"
                            End If
                            ' The decimal fields use the same invariant-culture conversion as the
                            ' update path, so both paths read the same text as the same value.
                            If vCredit.CreditAmount <> "" Then
                                .Parameters.Add(New OracleParameter("CreditAmount", Convert.ToDecimal(vCredit.CreditAmount, Globalization.CultureInfo.InvariantCulture)))
                                vParamaters = vParamaters & ",CreditAmount"
                                vValues = vValues & ",:CreditAmount"
                            End If
                            If vCredit.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID", vCredit.CurrencyRef_ListID))
                                vParamaters = vParamaters & ",CurrencyRef_ListID"
                                vValues = vValues & ",:CurrencyRef_ListID"
                            End If
                            If vCredit.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName", vCredit.CurrencyRef_FullName))
                                vParamaters = vParamaters & ",CurrencyRef_FullName"
                                vValues = vValues & ",:CurrencyRef_FullName"
                            End If
                            If vCredit.ExchangeRate <> "" Then
                                .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(vCredit.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                                vParamaters = vParamaters & ",ExchangeRate"
                                vValues = vValues & ",:ExchangeRate"
                            End If
                            ' The decimal fields accept a sign and a decimal point, so "-40.00" is
                            ' stored as -40.00 with its sign.
                            If vCredit.CreditAmountInHomeCurrency <> "" Then
                                .Parameters.Add(New OracleParameter("CreditAmountInHomeCurrency", Convert.ToDecimal(vCredit.CreditAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                vParamaters = vParamaters & ",CreditAmountInHomeCurrency"
                                vValues = vValues & ",:CreditAmountInHomeCurrency"
                            End If
                            If vCredit.RefNumber <> "" Then
                                .Parameters.Add(New OracleParameter("RefNumber", vCredit.RefNumber))
                                vParamaters = vParamaters & ",RefNumber"
                                vValues = vValues & ",:RefNumber"
                            End If
                            If vCredit.Memo <> "" Then
                                .Parameters.Add(New OracleParameter("Memo", vCredit.Memo))
                                vParamaters = vParamaters & ",Memo"
                                vValues = vValues & ",:Memo"
                            End If
                            If vCredit.OpenAmount <> "" Then
                                .Parameters.Add(New OracleParameter("OpenAmount", Convert.ToDecimal(vCredit.OpenAmount, Globalization.CultureInfo.InvariantCulture)))
                                vParamaters = vParamaters & ",OpenAmount"
                                vValues = vValues & ",:OpenAmount"
                            End If
                            ' The insert writes nothing to LSData; only the update path sets it.
                            If vCredit.ExternalGUID <> "" Then
                                .Parameters.Add(New OracleParameter("ExternalGUID", vCredit.ExternalGUID))
                                vParamaters = vParamaters & ",ExternalGUID"
                                vValues = vValues & ",:ExternalGUID"
                            End If

                            ' UserData closes the optional columns. The insert path has no Replace
                            ' step; its column list relies on TxnID opening it.
                            If vCredit.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", vCredit.UserData))
                                vParamaters = vParamaters & ",UserData"
                                vValues = vValues & ",:UserData"
                            End If
                            ' Worked example: TxnID "T1", a TxnDate and CreditAmount "150.25" give
                            ' "INSERT INTO vendorcredit ( TxnID,TxnDate,CreditAmount ) VALUES (
                            ' :TxnID,:TxnDate,:CreditAmount )", with three parameters added in
                            ' that same order.
                            vInsertQuery = vInsertQuery & vParamaters & " ) VALUES ( " & vValues & " )"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = vInsertQuery
                        End With

                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' The counter rises only after ExecuteNonQuery returns, so a failed insert
                        ' leaves gRowsAdded unchanged.
                        GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                    End If
                End If

            Catch ex As Exception
                ' Disposes whatever command the shared field holds at the moment of the failure.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The entry joins the credit's TxnID, the statement text as built so far and the
                ' exception message. A Nothing TxnID is joined as an empty string.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & vCredit.TxnID & ". " & vInsertQuery & " " & ex.Message, gMyName, False)
                ' NewError records the failure against TableNameQB with the exception message, and
                ' the loop then moves on to the next credit.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try
        Next
        ' Child tables are written only when gSupportSubTablesPopulate is set. Otherwise the
        ' stored child rows are left as they are, neither deleted nor replaced.
        If gSupportSubTablesPopulate Then
            ' Linked transactions come first, in their own pass over the whole list. The expense,
            ' item and item group passes follow, and each of them also walks the whole list.
            For Each vCredit In _vendorCreditList
                ' A credit with no linked transactions gets only the delete, in the Else branch.
                ' Rows already stored for it are deleted and not replaced.
                If vCredit.linkedTxnList.Count > 0 Then
                    Try
                        ' In each child pass, the cancel check sits inside the branch for a
                        ' non-empty list, so credits with empty lists get their delete without
                        ' gCancel being read.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        Else
                            ' The stored rows are deleted before any insert, so a rerun for the
                            ' same credit does not duplicate them. If an insert below throws, the
                            ' delete has already happened, and the rows inserted before the
                            ' failure are all that remain for this credit.
                            DeleteChildRecordFromDB("linkedtxnret", vCredit.TxnID)
                            RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                            ' currRecord and totRecord belong to one credit, so RecordEvent
                            ' restarts for each credit's list, for example 1 of 3, 2 of 3, 3 of 3.
                            Dim currRecord As Long = 0
                            Dim totRecord As Long = vCredit.linkedTxnList.Count
                            For Each _LinkedTxn In vCredit.linkedTxnList
                                currRecord += 1
                                RaiseEvent RecordEvent(currRecord, totRecord)
                                ' The shared builders are reset for each row so that columns of
                                ' the previous linked transaction do not carry into this
                                ' statement.
                                vParamaters = ""
                                vValues = ""
                                vInsertQuery = "INSERT INTO linkedtxnret (" & " "
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' This TxnID is read from the linked transaction in the list,
                                    ' not from vCredit.TxnID, which this pass uses only for the
                                    ' delete.
                                    If _LinkedTxn.TxnID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnID", _LinkedTxn.TxnID))
                                        vParamaters = vParamaters & "TxnID"
                                        vValues = vValues & ":TxnID"
                                    End If
                                    If _LinkedTxn.TxnType <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnType", _LinkedTxn.TxnType))
                                        vParamaters = vParamaters & ",TxnType"
                                        vValues = vValues & ",:TxnType"
                                    End If
                                    ' Dates in child rows also parse with the current culture, and
                                    ' unreadable text ends this credit's pass through the Catch.
                                    If _LinkedTxn.TxnDate <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(_LinkedTxn.TxnDate)))
                                        vParamaters = vParamaters & ",TxnDate"
                                        vValues = vValues & ",:TxnDate"
                                    End If
                                    If _LinkedTxn.RefNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("RefNumber", _LinkedTxn.RefNumber))
                                        vParamaters = vParamaters & ",RefNumber"
                                        vValues = vValues & ",:RefNumber"
                                    End If
                                    If _LinkedTxn.LinkType <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkType", _LinkedTxn.LinkType))
                                        vParamaters = vParamaters & ",LinkType"
                                        vValues = vValues & ",:LinkType"
                                    End If
                                    If _LinkedTxn.Amount <> "" Then
                                        ' Amount is converted with the invariant culture, and
                                        ' unreadable text ends this credit's linked transactions.
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(_LinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture)))
                                        vParamaters = vParamaters & ",Amount"
                                        vValues = vValues & ",:Amount"
                                    End If
                                    ' PARENT_IDKEY is taken from the child object as given; this
                                    ' method does not fill it from vCredit.
                                    If _LinkedTxn.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", _LinkedTxn.PARENT_IDKEY))
                                        vParamaters = vParamaters & ",PARENT_IDKEY"
                                        vValues = vValues & ",:PARENT_IDKEY"
                                    End If
                                    ' -1 marks a missing sequence number. SeqNum is the only field
                                    ' here that is not a string, so it is tested against -1
                                    ' instead of "". Any other value, 0 included, is written.
                                    If _LinkedTxn.SeqNum <> -1 Then
                                        ' The number is bound as its string form, so 2 is sent as
                                        ' "2".
                                        .Parameters.Add(New OracleParameter("SeqNum", _LinkedTxn.SeqNum.ToString()))
                                        vParamaters = vParamaters & ",SeqNum"
                                        vValues = vValues & ",:SeqNum"
                                    End If
                                    ' Built the same way as the header insert: a linked
                                    ' transaction with TxnID and Amount gives "INSERT INTO
                                    ' linkedtxnret ( TxnID,Amount ) VALUES ( :TxnID,:Amount )".
                                    vInsertQuery = vInsertQuery & vParamaters & " ) VALUES ( " & vValues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = vInsertQuery
                                End With

                                ' Each child row is its own statement and its own round trip;
                                ' nothing is batched.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure ends only this credit's linked transactions. The outer loop
                        ' moves on to the next credit, whose delete and inserts run as usual.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & vCredit.TxnID & ". " & vInsertQuery & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' With an empty list, the stored rows are deleted and none are inserted. This
                    ' call sits outside any Try, so an exception it throws leaves the method
                    ' instead of being logged here.
                    DeleteChildRecordFromDB("linkedtxnret", vCredit.TxnID)
                End If
            Next

            ' Starts the expense-line pass, which runs only after every credit's linked
            ' transactions have been handled.
            For Each vCredit In _vendorCreditList
                ' Expense lines follow the same replace pattern: delete by the credit's TxnID,
                ' then insert each line. A credit with an empty list gets only the delete, which
                ' removes whatever rows are already stored.
                If vCredit.expenseLineRetList.Count > 0 Then
                    Try
                        ' The same per-credit cancel check as before; returning here also skips
                        ' the item and item group passes.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        Else
                            ' Clears expenselineret for the credit's TxnID before the new lines
                            ' are inserted.
                            DeleteChildRecordFromDB("expenselineret", vCredit.TxnID)
                            RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                            Dim currRecord As Long = 0
                            ' Progress restarts for each credit and counts expense lines, for
                            ' example 1 of 4 up to 4 of 4.
                            Dim totRecord As Long = vCredit.expenseLineRetList.Count
                            For Each _ExpenseLineRet In vCredit.expenseLineRetList
                                currRecord += 1
                                RaiseEvent RecordEvent(currRecord, totRecord)
                                vParamaters = ""
                                vValues = ""
                                vInsertQuery = "INSERT INTO expenselineret (" & " "
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' TxnLineID opens the column list, and every later expense
                                    ' column is appended with a leading comma.
                                    If _ExpenseLineRet.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", _ExpenseLineRet.TxnLineID))
                                        vParamaters = vParamaters & "TxnLineID"
                                        vValues = vValues & ":TxnLineID"
                                    End If
                                    ' The account reference pair is written half by half, like the
                                    ' header references.
                                    If _ExpenseLineRet.AccountRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("AccountRef_ListID", _ExpenseLineRet.AccountRef_ListID))
                                        vParamaters = vParamaters & ",AccountRef_ListID"
                                        vValues = vValues & ",:AccountRef_ListID"
                                    End If
                                    If _ExpenseLineRet.AccountRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("AccountRef_FullName", _ExpenseLineRet.AccountRef_FullName))
                                        vParamaters = vParamaters & ",AccountRef_FullName"
                                        vValues = vValues & ",:AccountRef_FullName"
                                    End If
                                    ' Amount is converted to decimal with the invariant culture,
                                    ' like the header amounts. Unreadable text ends this credit's
                                    ' expense lines at that row.
                                    If _ExpenseLineRet.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(_ExpenseLineRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                        vParamaters = vParamaters & ",Amount"
                                        vValues = vValues & ",:Amount"
                                    End If
                                    If _ExpenseLineRet.Memo <> "" Then
                                        .Parameters.Add(New OracleParameter("Memo", _ExpenseLineRet.Memo))
                                        vParamaters = vParamaters & ",Memo"
                                        vValues = vValues & ",:Memo"
                                    End If
                                    If _ExpenseLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", _ExpenseLineRet.CustomerRef_ListID))
                                        vParamaters = vParamaters & ",CustomerRef_ListID"
                                        vValues = vValues & ",:CustomerRef_ListID"
                                    End If
                                    If _ExpenseLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", _ExpenseLineRet.CustomerRef_FullName))
                                        vParamaters = vParamaters & ",CustomerRef_FullName"
                                        vValues = vValues & ",:CustomerRef_FullName"
                                    End If
                                    If _ExpenseLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", _ExpenseLineRet.ClassRef_ListID))
                                        vParamaters = vParamaters & ",ClassRef_ListID"
                                        vValues = vValues & ",:ClassRef_ListID"
                                    End If
                                    If _ExpenseLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", _ExpenseLineRet.ClassRef_FullName))
                                        vParamaters = vParamaters & ",ClassRef_FullName"
                                        vValues = vValues & ",:ClassRef_FullName"
                                    End If
                                    If _ExpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", _ExpenseLineRet.SalesTaxCodeRef_ListID))
                                        vParamaters = vParamaters & ",SalesTaxCodeRef_ListID"
                                        vValues = vValues & ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If _ExpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", _ExpenseLineRet.SalesTaxCodeRef_FullName))
                                        vParamaters = vParamaters & ",SalesTaxCodeRef_FullName"
                                        vValues = vValues & ",:SalesTaxCodeRef_FullName"
                                    End If
                                    ' BillableStatus is stored as the text it holds.
                                    If _ExpenseLineRet.BillableStatus <> "" Then
                                        .Parameters.Add(New OracleParameter("BillableStatus", _ExpenseLineRet.BillableStatus))
                                        vParamaters = vParamaters & ",BillableStatus"
                                        vValues = vValues & ",:BillableStatus"
                                    End If
                                    If _ExpenseLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID", _ExpenseLineRet.SalesRepRef_ListID))
                                        vParamaters = vParamaters & ",SalesRepRef_ListID"
                                        vValues = vValues & ",:SalesRepRef_ListID"
                                    End If
                                    If _ExpenseLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName", _ExpenseLineRet.SalesRepRef_FullName))
                                        vParamaters = vParamaters & ",SalesRepRef_FullName"
                                        vValues = vValues & ",:SalesRepRef_FullName"
                                    End If
                                    ' The fifteen custom fields are optional text columns. Each
                                    ' block writes its column, its placeholder and its parameter
                                    ' together, so adding or dropping one keeps positional binding
                                    ' intact.
                                    If _ExpenseLineRet.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", _ExpenseLineRet.CustomField1))
                                        vParamaters = vParamaters & ",CustomField1"
                                        vValues = vValues & ",:CustomField1"
                                    End If
                                    If _ExpenseLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", _ExpenseLineRet.CustomField2))
                                        vParamaters = vParamaters & ",CustomField2"
                                        vValues = vValues & ",:CustomField2"
                                    End If
                                    If _ExpenseLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", _ExpenseLineRet.CustomField3))
                                        vParamaters = vParamaters & ",CustomField3"
                                        vValues = vValues & ",:CustomField3"
                                    End If
                                    If _ExpenseLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", _ExpenseLineRet.CustomField4))
                                        vParamaters = vParamaters & ",CustomField4"
                                        vValues = vValues & ",:CustomField4"
                                    End If
                                    If _ExpenseLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", _ExpenseLineRet.CustomField5))
                                        vParamaters = vParamaters & ",CustomField5"
                                        vValues = vValues & ",:CustomField5"
                                    End If
                                    If _ExpenseLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", _ExpenseLineRet.CustomField6))
                                        vParamaters = vParamaters & ",CustomField6"
                                        vValues = vValues & ",:CustomField6"
                                    End If
                                    If _ExpenseLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", _ExpenseLineRet.CustomField7))
                                        vParamaters = vParamaters & ",CustomField7"
                                        vValues = vValues & ",:CustomField7"
                                    End If
                                    If _ExpenseLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", _ExpenseLineRet.CustomField8))
                                        vParamaters = vParamaters & ",CustomField8"
                                        vValues = vValues & ",:CustomField8"
                                    End If
                                    If _ExpenseLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", _ExpenseLineRet.CustomField9))
                                        vParamaters = vParamaters & ",CustomField9"
                                        vValues = vValues & ",:CustomField9"
                                    End If
                                    If _ExpenseLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", _ExpenseLineRet.CustomField10))
                                        vParamaters = vParamaters & ",CustomField10"
                                        vValues = vValues & ",:CustomField10"
                                    End If
                                    If _ExpenseLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", _ExpenseLineRet.CustomField11))
                                        vParamaters = vParamaters & ",CustomField11"
                                        vValues = vValues & ",:CustomField11"
                                    End If
                                    If _ExpenseLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", _ExpenseLineRet.CustomField12))
                                        vParamaters = vParamaters & ",CustomField12"
                                        vValues = vValues & ",:CustomField12"
                                    End If
                                    If _ExpenseLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", _ExpenseLineRet.CustomField13))
                                        vParamaters = vParamaters & ",CustomField13"
                                        vValues = vValues & ",:CustomField13"
                                    End If
                                    If _ExpenseLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", _ExpenseLineRet.CustomField14))
                                        vParamaters = vParamaters & ",CustomField14"
                                        vValues = vValues & ",:CustomField14"
                                    End If
                                    If _ExpenseLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", _ExpenseLineRet.CustomField15))
                                        vParamaters = vParamaters & ",CustomField15"
                                        vValues = vValues & ",:CustomField15"
                                    End If
                                    ' PARENT_IDKEY comes from the line itself; vCredit.TxnID is
                                    ' not copied into it here.
                                    If _ExpenseLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", _ExpenseLineRet.PARENT_IDKEY))
                                        vParamaters = vParamaters & ",PARENT_IDKEY"
                                        vValues = vValues & ",:PARENT_IDKEY"
                                    End If
                                    ' SeqNum uses the -1 sentinel as in the linked pass, so 0 is
                                    ' written.
                                    If _ExpenseLineRet.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", _ExpenseLineRet.SeqNum.ToString()))
                                        vParamaters = vParamaters & ",SeqNum"
                                        vValues = vValues & ",:SeqNum"
                                    End If
                                    ' An expense line with TxnLineID, Amount "75" and a Memo gives
                                    ' "INSERT INTO expenselineret ( TxnLineID,Amount,Memo ) VALUES
                                    ' ( :TxnLineID,:Amount,:Memo )".
                                    vInsertQuery = vInsertQuery & vParamaters & " ) VALUES ( " & vValues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = vInsertQuery
                                End With

                                ' Executed and disposed before the next line's text is built, as
                                ' in the other passes.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure stops this credit's remaining expense lines. The delete has
                        ' already run, so only the lines inserted before the failing one remain.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & vCredit.TxnID & ". " & vInsertQuery & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' For an empty list the delete runs alone, outside the Try, as in the linked
                    ' pass.
                    DeleteChildRecordFromDB("expenselineret", vCredit.TxnID)
                End If
            Next

            ' Item-line pass. It runs before the group pass, which also inserts into itemlineret.
            For Each vCredit In _vendorCreditList
                ' Lines held inside group lines are not written here; the next pass writes them
                ' from each group line's own itemLineRetList.
                If vCredit.itemLineRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        Else
                            ' Clears itemlineret for the credit's TxnID before the inserts.
                            DeleteChildRecordFromDB("itemlineret", vCredit.TxnID)
                            RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                            Dim currRecord As Long = 0
                            Dim totRecord As Long = vCredit.itemLineRetList.Count
                            For Each _ItemLineRet In vCredit.itemLineRetList
                                currRecord += 1
                                RaiseEvent RecordEvent(currRecord, totRecord)
                                vParamaters = ""
                                vValues = ""
                                vInsertQuery = "INSERT INTO itemlineret (" & " "
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' As in the expense pass, TxnLineID opens the column list.
                                    If _ItemLineRet.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", _ItemLineRet.TxnLineID))
                                        vParamaters = vParamaters & "TxnLineID"
                                        vValues = vValues & ":TxnLineID"
                                    End If
                                    If _ItemLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", _ItemLineRet.ItemRef_ListID))
                                        vParamaters = vParamaters & ",ItemRef_ListID"
                                        vValues = vValues & ",:ItemRef_ListID"
                                    End If
                                    If _ItemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", _ItemLineRet.ItemRef_FullName))
                                        vParamaters = vParamaters & ",ItemRef_FullName"
                                        vValues = vValues & ",:ItemRef_FullName"
                                    End If
                                    If _ItemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID", _ItemLineRet.SalesRepRef_ListID))
                                        vParamaters = vParamaters & ",SalesRepRef_ListID"
                                        vValues = vValues & ",:SalesRepRef_ListID"
                                    End If
                                    If _ItemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName", _ItemLineRet.SalesRepRef_FullName))
                                        vParamaters = vParamaters & ",SalesRepRef_FullName"
                                        vValues = vValues & ",:SalesRepRef_FullName"
                                    End If
                                    ' The inventory site and site location references are two more
                                    ' pairs, and each half is optional.
                                    If _ItemLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", _ItemLineRet.InvSiteRef_ListID))
                                        vParamaters = vParamaters & ",InvSiteRef_ListID"
                                        vValues = vValues & ",:InvSiteRef_ListID"
                                    End If
                                    If _ItemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", _ItemLineRet.InvSiteRef_FullName))
                                        vParamaters = vParamaters & ",InvSiteRef_FullName"
                                        vValues = vValues & ",:InvSiteRef_FullName"
                                    End If
                                    If _ItemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", _ItemLineRet.InvSiteLocRef_ListID))
                                        vParamaters = vParamaters & ",InvSiteLocRef_ListID"
                                        vValues = vValues & ",:InvSiteLocRef_ListID"
                                    End If
                                    If _ItemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", _ItemLineRet.InvSiteLocRef_FullName))
                                        vParamaters = vParamaters & ",InvSiteLocRef_FullName"
                                        vValues = vValues & ",:InvSiteLocRef_FullName"
                                    End If
                                    ' SerialNumber and LotNumber are stored as text.
                                    If _ItemLineRet.SerialNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber", _ItemLineRet.SerialNumber))
                                        vParamaters = vParamaters & ",SerialNumber"
                                        vValues = vValues & ",:SerialNumber"
                                    End If
                                    If _ItemLineRet.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", _ItemLineRet.LotNumber))
                                        vParamaters = vParamaters & ",LotNumber"
                                        vValues = vValues & ",:LotNumber"
                                    End If
                                    ' The Desc property is stored in a column named Description,
                                    ' and the placeholder and parameter use that same name.
                                    If _ItemLineRet.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", _ItemLineRet.Desc))
                                        vParamaters = vParamaters & ",Description"
                                        vValues = vValues & ",:Description"
                                    End If
                                    ' Quantity, Cost and Amount each parse with the invariant
                                    ' culture, so "2" and "12.50" become 2 and 12.50. The product
                                    ' of Quantity and Cost is not checked against Amount.
                                    If _ItemLineRet.Quantity <> "" Then
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(_ItemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                        vParamaters = vParamaters & ",Quantity"
                                        vValues = vValues & ",:Quantity"
                                    End If
                                    If _ItemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", _ItemLineRet.UnitOfMeasure))
                                        vParamaters = vParamaters & ",UnitOfMeasure"
                                        vValues = vValues & ",:UnitOfMeasure"
                                    End If
                                    If _ItemLineRet.Cost <> "" Then
                                        .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(_ItemLineRet.Cost, Globalization.CultureInfo.InvariantCulture)))
                                        vParamaters = vParamaters & ",Cost"
                                        vValues = vValues & ",:Cost"
                                    End If
                                    If _ItemLineRet.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(_ItemLineRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                        vParamaters = vParamaters & ",Amount"
                                        vValues = vValues & ",:Amount"
                                    End If
                                    If _ItemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", _ItemLineRet.CustomerRef_ListID))
                                        vParamaters = vParamaters & ",CustomerRef_ListID"
                                        vValues = vValues & ",:CustomerRef_ListID"
                                    End If
                                    If _ItemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", _ItemLineRet.CustomerRef_FullName))
                                        vParamaters = vParamaters & ",CustomerRef_FullName"
                                        vValues = vValues & ",:CustomerRef_FullName"
                                    End If
                                    If _ItemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", _ItemLineRet.ClassRef_ListID))
                                        vParamaters = vParamaters & ",ClassRef_ListID"
                                        vValues = vValues & ",:ClassRef_ListID"
                                    End If
                                    If _ItemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", _ItemLineRet.ClassRef_FullName))
                                        vParamaters = vParamaters & ",ClassRef_FullName"
                                        vValues = vValues & ",:ClassRef_FullName"
                                    End If
                                    If _ItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", _ItemLineRet.SalesTaxCodeRef_ListID))
                                        vParamaters = vParamaters & ",SalesTaxCodeRef_ListID"
                                        vValues = vValues & ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If _ItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", _ItemLineRet.SalesTaxCodeRef_FullName))
                                        vParamaters = vParamaters & ",SalesTaxCodeRef_FullName"
                                        vValues = vValues & ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If _ItemLineRet.BillableStatus <> "" Then
                                        .Parameters.Add(New OracleParameter("BillableStatus", _ItemLineRet.BillableStatus))
                                        vParamaters = vParamaters & ",BillableStatus"
                                        vValues = vValues & ",:BillableStatus"
                                    End If
                                    ' LinkedTxnID and LinkedTxnLineID are stored as given when
                                    ' present, with no lookup of the linked transaction.
                                    If _ItemLineRet.LinkedTxnID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnID", _ItemLineRet.LinkedTxnID))
                                        vParamaters = vParamaters & ",LinkedTxnID"
                                        vValues = vValues & ",:LinkedTxnID"
                                    End If
                                    If _ItemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnLineID", _ItemLineRet.LinkedTxnLineID))
                                        vParamaters = vParamaters & ",LinkedTxnLineID"
                                        vValues = vValues & ",:LinkedTxnLineID"
                                    End If
                                    ' The custom fields follow the same rule as in the expense
                                    ' pass: each block adds its column, its placeholder and its
                                    ' parameter in one step.
                                    If _ItemLineRet.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", _ItemLineRet.CustomField1))
                                        vParamaters = vParamaters & ",CustomField1"
                                        vValues = vValues & ",:CustomField1"
                                    End If
                                    If _ItemLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", _ItemLineRet.CustomField2))
                                        vParamaters = vParamaters & ",CustomField2"
                                        vValues = vValues & ",:CustomField2"
                                    End If
                                    If _ItemLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", _ItemLineRet.CustomField3))
                                        vParamaters = vParamaters & ",CustomField3"
                                        vValues = vValues & ",:CustomField3"
                                    End If
                                    If _ItemLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", _ItemLineRet.CustomField4))
                                        vParamaters = vParamaters & ",CustomField4"
                                        vValues = vValues & ",:CustomField4"
                                    End If
                                    If _ItemLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", _ItemLineRet.CustomField5))
                                        vParamaters = vParamaters & ",CustomField5"
                                        vValues = vValues & ",:CustomField5"
                                    End If
                                    If _ItemLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", _ItemLineRet.CustomField6))
                                        vParamaters = vParamaters & ",CustomField6"
                                        vValues = vValues & ",:CustomField6"
                                    End If
                                    If _ItemLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", _ItemLineRet.CustomField7))
                                        vParamaters = vParamaters & ",CustomField7"
                                        vValues = vValues & ",:CustomField7"
                                    End If
                                    If _ItemLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", _ItemLineRet.CustomField8))
                                        vParamaters = vParamaters & ",CustomField8"
                                        vValues = vValues & ",:CustomField8"
                                    End If
                                    If _ItemLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", _ItemLineRet.CustomField9))
                                        vParamaters = vParamaters & ",CustomField9"
                                        vValues = vValues & ",:CustomField9"
                                    End If
                                    If _ItemLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", _ItemLineRet.CustomField10))
                                        vParamaters = vParamaters & ",CustomField10"
                                        vValues = vValues & ",:CustomField10"
                                    End If
                                    If _ItemLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", _ItemLineRet.CustomField11))
                                        vParamaters = vParamaters & ",CustomField11"
                                        vValues = vValues & ",:CustomField11"
                                    End If
                                    If _ItemLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", _ItemLineRet.CustomField12))
                                        vParamaters = vParamaters & ",CustomField12"
                                        vValues = vValues & ",:CustomField12"
                                    End If
                                    If _ItemLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", _ItemLineRet.CustomField13))
                                        vParamaters = vParamaters & ",CustomField13"
                                        vValues = vValues & ",:CustomField13"
                                    End If
                                    If _ItemLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", _ItemLineRet.CustomField14))
                                        vParamaters = vParamaters & ",CustomField14"
                                        vValues = vValues & ",:CustomField14"
                                    End If
                                    If _ItemLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", _ItemLineRet.CustomField15))
                                        vParamaters = vParamaters & ",CustomField15"
                                        vValues = vValues & ",:CustomField15"
                                    End If
                                    If _ItemLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", _ItemLineRet.PARENT_IDKEY))
                                        vParamaters = vParamaters & ",PARENT_IDKEY"
                                        vValues = vValues & ",:PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written only when the line carries one;
                                    ' otherwise the column is left out of the insert.
                                    If _ItemLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", _ItemLineRet.GroupPARENT_IDKEY))
                                        vParamaters = vParamaters & ",GroupPARENT_IDKEY"
                                        vValues = vValues & ",:GroupPARENT_IDKEY"
                                    End If
                                    ' The -1 sentinel again; any other SeqNum is bound as text.
                                    If _ItemLineRet.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", _ItemLineRet.SeqNum.ToString()))
                                        vParamaters = vParamaters & ",SeqNum"
                                        vValues = vValues & ",:SeqNum"
                                    End If
                                    ' A line with TxnLineID, ItemRef_ListID and Quantity gives
                                    ' "INSERT INTO itemlineret ( TxnLineID,ItemRef_ListID,Quantity
                                    ' ) VALUES ( :TxnLineID,:ItemRef_ListID,:Quantity )".
                                    vInsertQuery = vInsertQuery & vParamaters & " ) VALUES ( " & vValues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = vInsertQuery
                                End With

                                ' One statement per item line, run before the next line's text is
                                ' built.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure ends this credit's remaining item lines only. Rows inserted
                        ' before it stay, and the next credit proceeds normally.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & vCredit.TxnID & ". " & vInsertQuery & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Delete only, outside the Try, for a credit with no item lines.
                    DeleteChildRecordFromDB("itemlineret", vCredit.TxnID)
                End If
            Next

            ' Item group pass, the last one. Each group line is inserted, and then its own item
            ' lines are rewritten.
            For Each vCredit In _vendorCreditList
                ' For a credit without group lines, the Else branch calls the delete only for
                ' itemgrouplineret, keyed by the credit's TxnID.
                If vCredit.itemGroupLineRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        Else
                            ' Clears the group rows stored under the credit's TxnID.
                            DeleteChildRecordFromDB("itemgrouplineret", vCredit.TxnID)
                            ' RecordEvent below counts group lines only; the nested item lines
                            ' report no progress.
                            RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                            Dim currRecord As Long = 0
                            Dim totRecord As Long = vCredit.itemGroupLineRetList.Count
                            ' Each group line is handled as a whole: its own row first, then its
                            ' nested item lines.
                            For Each _ItemGroupLineRet In vCredit.itemGroupLineRetList
                                currRecord += 1
                                RaiseEvent RecordEvent(currRecord, totRecord)
                                vParamaters = ""
                                vValues = ""
                                vInsertQuery = "INSERT INTO itemgrouplineret (" & " "
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' TxnLineID opens the group's column list; every other group
                                    ' column is appended with a leading comma.
                                    If _ItemGroupLineRet.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", _ItemGroupLineRet.TxnLineID))
                                        vParamaters = vParamaters & "TxnLineID"
                                        vValues = vValues & ":TxnLineID"
                                    End If
                                    If _ItemGroupLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", _ItemGroupLineRet.ItemRef_ListID))
                                        vParamaters = vParamaters & ",ItemRef_ListID"
                                        vValues = vValues & ",:ItemRef_ListID"
                                    End If
                                    If _ItemGroupLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", _ItemGroupLineRet.ItemRef_FullName))
                                        vParamaters = vParamaters & ",ItemRef_FullName"
                                        vValues = vValues & ",:ItemRef_FullName"
                                    End If
                                    ' ItemGroupRef is a list ID and full name pair, written half
                                    ' by half.
                                    If _ItemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", _ItemGroupLineRet.ItemGroupRef_ListID))
                                        vParamaters = vParamaters & ",ItemGroupRef_ListID"
                                        vValues = vValues & ",:ItemGroupRef_ListID"
                                    End If
                                    If _ItemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", _ItemGroupLineRet.ItemGroupRef_FullName))
                                        vParamaters = vParamaters & ",ItemGroupRef_FullName"
                                        vValues = vValues & ",:ItemGroupRef_FullName"
                                    End If
                                    If _ItemGroupLineRet.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", _ItemGroupLineRet.Desc))
                                        vParamaters = vParamaters & ",Description"
                                        vValues = vValues & ",:Description"
                                    End If
                                    ' Quantity and TotalAmount parse with the invariant culture,
                                    ' so "3" becomes 3.
                                    If _ItemGroupLineRet.Quantity <> "" Then
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(_ItemGroupLineRet.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                        vParamaters = vParamaters & ",Quantity"
                                        vValues = vValues & ",:Quantity"
                                    End If
                                    If _ItemGroupLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", _ItemGroupLineRet.UnitOfMeasure))
                                        vParamaters = vParamaters & ",UnitOfMeasure"
                                        vValues = vValues & ",:UnitOfMeasure"
                                    End If
                                    If _ItemGroupLineRet.TotalAmount <> "" Then
                                        .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(_ItemGroupLineRet.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                        vParamaters = vParamaters & ",TotalAmount"
                                        vValues = vValues & ",:TotalAmount"
                                    End If
                                    ' Custom fields as in the other line tables, each written only
                                    ' when non-empty.
                                    If _ItemGroupLineRet.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", _ItemGroupLineRet.CustomField1))
                                        vParamaters = vParamaters & ",CustomField1"
                                        vValues = vValues & ",:CustomField1"
                                    End If
                                    If _ItemGroupLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", _ItemGroupLineRet.CustomField2))
                                        vParamaters = vParamaters & ",CustomField2"
                                        vValues = vValues & ",:CustomField2"
                                    End If
                                    If _ItemGroupLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", _ItemGroupLineRet.CustomField3))
                                        vParamaters = vParamaters & ",CustomField3"
                                        vValues = vValues & ",:CustomField3"
                                    End If
                                    If _ItemGroupLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", _ItemGroupLineRet.CustomField4))
                                        vParamaters = vParamaters & ",CustomField4"
                                        vValues = vValues & ",:CustomField4"
                                    End If
                                    If _ItemGroupLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", _ItemGroupLineRet.CustomField5))
                                        vParamaters = vParamaters & ",CustomField5"
                                        vValues = vValues & ",:CustomField5"
                                    End If
                                    If _ItemGroupLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", _ItemGroupLineRet.CustomField6))
                                        vParamaters = vParamaters & ",CustomField6"
                                        vValues = vValues & ",:CustomField6"
                                    End If
                                    If _ItemGroupLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", _ItemGroupLineRet.CustomField7))
                                        vParamaters = vParamaters & ",CustomField7"
                                        vValues = vValues & ",:CustomField7"
                                    End If
                                    If _ItemGroupLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", _ItemGroupLineRet.CustomField8))
                                        vParamaters = vParamaters & ",CustomField8"
                                        vValues = vValues & ",:CustomField8"
                                    End If
                                    If _ItemGroupLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", _ItemGroupLineRet.CustomField9))
                                        vParamaters = vParamaters & ",CustomField9"
                                        vValues = vValues & ",:CustomField9"
                                    End If
                                    If _ItemGroupLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", _ItemGroupLineRet.CustomField10))
                                        vParamaters = vParamaters & ",CustomField10"
                                        vValues = vValues & ",:CustomField10"
                                    End If
                                    If _ItemGroupLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", _ItemGroupLineRet.CustomField11))
                                        vParamaters = vParamaters & ",CustomField11"
                                        vValues = vValues & ",:CustomField11"
                                    End If
                                    If _ItemGroupLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", _ItemGroupLineRet.CustomField12))
                                        vParamaters = vParamaters & ",CustomField12"
                                        vValues = vValues & ",:CustomField12"
                                    End If
                                    If _ItemGroupLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", _ItemGroupLineRet.CustomField13))
                                        vParamaters = vParamaters & ",CustomField13"
                                        vValues = vValues & ",:CustomField13"
                                    End If
                                    If _ItemGroupLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", _ItemGroupLineRet.CustomField14))
                                        vParamaters = vParamaters & ",CustomField14"
                                        vValues = vValues & ",:CustomField14"
                                    End If
                                    If _ItemGroupLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", _ItemGroupLineRet.CustomField15))
                                        vParamaters = vParamaters & ",CustomField15"
                                        vValues = vValues & ",:CustomField15"
                                    End If
                                    If _ItemGroupLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", _ItemGroupLineRet.PARENT_IDKEY))
                                        vParamaters = vParamaters & ",PARENT_IDKEY"
                                        vValues = vValues & ",:PARENT_IDKEY"
                                    End If
                                    ' The -1 sentinel marks no sequence number, as in every child
                                    ' table here.
                                    If _ItemGroupLineRet.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", _ItemGroupLineRet.SeqNum.ToString()))
                                        vParamaters = vParamaters & ",SeqNum"
                                        vValues = vValues & ",:SeqNum"
                                    End If
                                    ' A group line with TxnLineID and TotalAmount gives "INSERT
                                    ' INTO itemgrouplineret ( TxnLineID,TotalAmount ) VALUES (
                                    ' :TxnLineID,:TotalAmount )".
                                    vInsertQuery = vInsertQuery & vParamaters & " ) VALUES ( " & vValues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = vInsertQuery
                                End With

                                ' The group row is written before its item lines, so a failure in
                                ' a nested item line leaves the group row stored.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()
                                ' The nested item lines are cleared by the group line's TxnLineID,
                                ' not by the credit's TxnID, so this delete runs once for each
                                ' group line just before that group's lines are inserted.
                                DeleteChildRecordFromDB("itemlineret", _ItemGroupLineRet.TxnLineID)
                                ' The nested lines reuse vParamaters, vValues, vInsertQuery and
                                ' commandOracle, which the group insert no longer needs once it
                                ' has run.
                                For Each _ItemLineRet In _ItemGroupLineRet.itemLineRetList
                                    vParamaters = ""
                                    vValues = ""
                                    ' These rows go into the same itemlineret table as the
                                    ' credit's own item lines written in the previous pass.
                                    vInsertQuery = "INSERT INTO itemlineret (" & " "
                                    commandOracle = New OracleCommand
                                    With commandOracle
                                        .Parameters.Clear()
                                        ' The column handling below repeats the item-line pass
                                        ' field for field, so a column added to itemlineret needs
                                        ' the same block in both places.
                                        If _ItemLineRet.TxnLineID <> "" Then
                                            .Parameters.Add(New OracleParameter("TxnLineID", _ItemLineRet.TxnLineID))
                                            vParamaters = vParamaters & "TxnLineID"
                                            vValues = vValues & ":TxnLineID"
                                        End If
                                        If _ItemLineRet.ItemRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("ItemRef_ListID", _ItemLineRet.ItemRef_ListID))
                                            vParamaters = vParamaters & ",ItemRef_ListID"
                                            vValues = vValues & ",:ItemRef_ListID"
                                        End If
                                        If _ItemLineRet.ItemRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("ItemRef_FullName", _ItemLineRet.ItemRef_FullName))
                                            vParamaters = vParamaters & ",ItemRef_FullName"
                                            vValues = vValues & ",:ItemRef_FullName"
                                        End If
                                        If _ItemLineRet.SalesRepRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", _ItemLineRet.SalesRepRef_ListID))
                                            vParamaters = vParamaters & ",SalesRepRef_ListID"
                                            vValues = vValues & ",:SalesRepRef_ListID"
                                        End If
                                        If _ItemLineRet.SalesRepRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", _ItemLineRet.SalesRepRef_FullName))
                                            vParamaters = vParamaters & ",SalesRepRef_FullName"
                                            vValues = vValues & ",:SalesRepRef_FullName"
                                        End If
                                        If _ItemLineRet.InvSiteRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", _ItemLineRet.InvSiteRef_ListID))
                                            vParamaters = vParamaters & ",InvSiteRef_ListID"
                                            vValues = vValues & ",:InvSiteRef_ListID"
                                        End If
                                        If _ItemLineRet.InvSiteRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", _ItemLineRet.InvSiteRef_FullName))
                                            vParamaters = vParamaters & ",InvSiteRef_FullName"
                                            vValues = vValues & ",:InvSiteRef_FullName"
                                        End If
                                        If _ItemLineRet.InvSiteLocRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", _ItemLineRet.InvSiteLocRef_ListID))
                                            vParamaters = vParamaters & ",InvSiteLocRef_ListID"
                                            vValues = vValues & ",:InvSiteLocRef_ListID"
                                        End If
                                        If _ItemLineRet.InvSiteLocRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", _ItemLineRet.InvSiteLocRef_FullName))
                                            vParamaters = vParamaters & ",InvSiteLocRef_FullName"
                                            vValues = vValues & ",:InvSiteLocRef_FullName"
                                        End If
                                        If _ItemLineRet.SerialNumber <> "" Then
                                            .Parameters.Add(New OracleParameter("SerialNumber", _ItemLineRet.SerialNumber))
                                            vParamaters = vParamaters & ",SerialNumber"
                                            vValues = vValues & ",:SerialNumber"
                                        End If
                                        If _ItemLineRet.LotNumber <> "" Then
                                            .Parameters.Add(New OracleParameter("LotNumber", _ItemLineRet.LotNumber))
                                            vParamaters = vParamaters & ",LotNumber"
                                            vValues = vValues & ",:LotNumber"
                                        End If
                                        ' Desc again maps to the Description column.
                                        If _ItemLineRet.Desc <> "" Then
                                            .Parameters.Add(New OracleParameter("Description", _ItemLineRet.Desc))
                                            vParamaters = vParamaters & ",Description"
                                            vValues = vValues & ",:Description"
                                        End If
                                        ' Quantity, Cost and Amount are converted with the invariant
                                        ' culture, and unreadable text ends this credit's group
                                        ' pass.
                                        If _ItemLineRet.Quantity <> "" Then
                                            .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(_ItemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                            vParamaters = vParamaters & ",Quantity"
                                            vValues = vValues & ",:Quantity"
                                        End If
                                        If _ItemLineRet.UnitOfMeasure <> "" Then
                                            .Parameters.Add(New OracleParameter("UnitOfMeasure", _ItemLineRet.UnitOfMeasure))
                                            vParamaters = vParamaters & ",UnitOfMeasure"
                                            vValues = vValues & ",:UnitOfMeasure"
                                        End If
                                        If _ItemLineRet.Cost <> "" Then
                                            .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(_ItemLineRet.Cost, Globalization.CultureInfo.InvariantCulture)))
                                            vParamaters = vParamaters & ",Cost"
                                            vValues = vValues & ",:Cost"
                                        End If
                                        If _ItemLineRet.Amount <> "" Then
                                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(_ItemLineRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                            vParamaters = vParamaters & ",Amount"
                                            vValues = vValues & ",:Amount"
                                        End If
                                        If _ItemLineRet.CustomerRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", _ItemLineRet.CustomerRef_ListID))
                                            vParamaters = vParamaters & ",CustomerRef_ListID"
                                            vValues = vValues & ",:CustomerRef_ListID"
                                        End If
                                        If _ItemLineRet.CustomerRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", _ItemLineRet.CustomerRef_FullName))
                                            vParamaters = vParamaters & ",CustomerRef_FullName"
                                            vValues = vValues & ",:CustomerRef_FullName"
                                        End If
                                        If _ItemLineRet.ClassRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("ClassRef_ListID", _ItemLineRet.ClassRef_ListID))
                                            vParamaters = vParamaters & ",ClassRef_ListID"
                                            vValues = vValues & ",:ClassRef_ListID"
                                        End If
                                        If _ItemLineRet.ClassRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("ClassRef_FullName", _ItemLineRet.ClassRef_FullName))
                                            vParamaters = vParamaters & ",ClassRef_FullName"
                                            vValues = vValues & ",:ClassRef_FullName"
                                        End If
                                        If _ItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", _ItemLineRet.SalesTaxCodeRef_ListID))
                                            vParamaters = vParamaters & ",SalesTaxCodeRef_ListID"
                                            vValues = vValues & ",:SalesTaxCodeRef_ListID"
                                        End If
                                        If _ItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", _ItemLineRet.SalesTaxCodeRef_FullName))
                                            vParamaters = vParamaters & ",SalesTaxCodeRef_FullName"
                                            vValues = vValues & ",:SalesTaxCodeRef_FullName"
                                        End If
                                        If _ItemLineRet.BillableStatus <> "" Then
                                            .Parameters.Add(New OracleParameter("BillableStatus", _ItemLineRet.BillableStatus))
                                            vParamaters = vParamaters & ",BillableStatus"
                                            vValues = vValues & ",:BillableStatus"
                                        End If
                                        ' The linked-transaction references are stored as given,
                                        ' as in the item-line pass.
                                        If _ItemLineRet.LinkedTxnID <> "" Then
                                            .Parameters.Add(New OracleParameter("LinkedTxnID", _ItemLineRet.LinkedTxnID))
                                            vParamaters = vParamaters & ",LinkedTxnID"
                                            vValues = vValues & ",:LinkedTxnID"
                                        End If
                                        If _ItemLineRet.LinkedTxnLineID <> "" Then
                                            .Parameters.Add(New OracleParameter("LinkedTxnLineID", _ItemLineRet.LinkedTxnLineID))
                                            vParamaters = vParamaters & ",LinkedTxnLineID"
                                            vValues = vValues & ",:LinkedTxnLineID"
                                        End If
                                        ' Custom fields one to fifteen, each written only when
                                        ' non-empty.
                                        If _ItemLineRet.CustomField1 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField1", _ItemLineRet.CustomField1))
                                            vParamaters = vParamaters & ",CustomField1"
                                            vValues = vValues & ",:CustomField1"
                                        End If
                                        If _ItemLineRet.CustomField2 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField2", _ItemLineRet.CustomField2))
                                            vParamaters = vParamaters & ",CustomField2"
                                            vValues = vValues & ",:CustomField2"
                                        End If
                                        If _ItemLineRet.CustomField3 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField3", _ItemLineRet.CustomField3))
                                            vParamaters = vParamaters & ",CustomField3"
                                            vValues = vValues & ",:CustomField3"
                                        End If
                                        If _ItemLineRet.CustomField4 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField4", _ItemLineRet.CustomField4))
                                            vParamaters = vParamaters & ",CustomField4"
                                            vValues = vValues & ",:CustomField4"
                                        End If
                                        If _ItemLineRet.CustomField5 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField5", _ItemLineRet.CustomField5))
                                            vParamaters = vParamaters & ",CustomField5"
                                            vValues = vValues & ",:CustomField5"
                                        End If
                                        If _ItemLineRet.CustomField6 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField6", _ItemLineRet.CustomField6))
                                            vParamaters = vParamaters & ",CustomField6"
                                            vValues = vValues & ",:CustomField6"
                                        End If
                                        If _ItemLineRet.CustomField7 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField7", _ItemLineRet.CustomField7))
                                            vParamaters = vParamaters & ",CustomField7"
                                            vValues = vValues & ",:CustomField7"
                                        End If
                                        If _ItemLineRet.CustomField8 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField8", _ItemLineRet.CustomField8))
                                            vParamaters = vParamaters & ",CustomField8"
                                            vValues = vValues & ",:CustomField8"
                                        End If
                                        If _ItemLineRet.CustomField9 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField9", _ItemLineRet.CustomField9))
                                            vParamaters = vParamaters & ",CustomField9"
                                            vValues = vValues & ",:CustomField9"
                                        End If
                                        If _ItemLineRet.CustomField10 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField10", _ItemLineRet.CustomField10))
                                            vParamaters = vParamaters & ",CustomField10"
                                            vValues = vValues & ",:CustomField10"
                                        End If
                                        If _ItemLineRet.CustomField11 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField11", _ItemLineRet.CustomField11))
                                            vParamaters = vParamaters & ",CustomField11"
                                            vValues = vValues & ",:CustomField11"
                                        End If
                                        If _ItemLineRet.CustomField12 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField12", _ItemLineRet.CustomField12))
                                            vParamaters = vParamaters & ",CustomField12"
                                            vValues = vValues & ",:CustomField12"
                                        End If
                                        If _ItemLineRet.CustomField13 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField13", _ItemLineRet.CustomField13))
                                            vParamaters = vParamaters & ",CustomField13"
                                            vValues = vValues & ",:CustomField13"
                                        End If
                                        If _ItemLineRet.CustomField14 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField14", _ItemLineRet.CustomField14))
                                            vParamaters = vParamaters & ",CustomField14"
                                            vValues = vValues & ",:CustomField14"
                                        End If
                                        If _ItemLineRet.CustomField15 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField15", _ItemLineRet.CustomField15))
                                            vParamaters = vParamaters & ",CustomField15"
                                            vValues = vValues & ",:CustomField15"
                                        End If
                                        If _ItemLineRet.PARENT_IDKEY <> "" Then
                                            .Parameters.Add(New OracleParameter("PARENT_IDKEY", _ItemLineRet.PARENT_IDKEY))
                                            vParamaters = vParamaters & ",PARENT_IDKEY"
                                            vValues = vValues & ",:PARENT_IDKEY"
                                        End If
                                        ' GroupPARENT_IDKEY is taken from the nested line as
                                        ' given; this loop does not fill it from the group line.
                                        If _ItemLineRet.GroupPARENT_IDKEY <> "" Then
                                            .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", _ItemLineRet.GroupPARENT_IDKEY))
                                            vParamaters = vParamaters & ",GroupPARENT_IDKEY"
                                            vValues = vValues & ",:GroupPARENT_IDKEY"
                                        End If
                                        ' A SeqNum of -1 leaves the column out; any other value is
                                        ' bound as text.
                                        If _ItemLineRet.SeqNum <> -1 Then
                                            .Parameters.Add(New OracleParameter("SeqNum", _ItemLineRet.SeqNum.ToString()))
                                            vParamaters = vParamaters & ",SeqNum"
                                            vValues = vValues & ",:SeqNum"
                                        End If
                                        ' Built the same way as the item-line pass, for example
                                        ' "INSERT INTO itemlineret ( TxnLineID,Amount ) VALUES (
                                        ' :TxnLineID,:Amount )".
                                        vInsertQuery = vInsertQuery & vParamaters & " ) VALUES ( " & vValues & " )"
                                        .Connection = oConnOracle
                                        .CommandType = CommandType.Text
                                        .CommandText = vInsertQuery
                                    End With

                                    ' Each nested line is executed and disposed before the next
                                    ' one is built.
                                    commandOracle.ExecuteNonQuery()
                                    commandOracle.Dispose()
                                Next
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure in a group insert or a nested insert ends the rest of this
                        ' credit's group pass, both its remaining nested lines and its remaining
                        ' groups. The next credit still runs.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & vCredit.TxnID & ". " & vInsertQuery & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Delete only, outside the Try, for a credit with no group lines.
                    DeleteChildRecordFromDB("itemgrouplineret", vCredit.TxnID)
                End If
            Next
        End If
    End Sub
End Class
