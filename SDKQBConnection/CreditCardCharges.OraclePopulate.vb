Imports Oracle.ManagedDataAccess.Client

Partial Public Class CreditCardCharges

    ''' <summary>
    ''' Writes each charge in _creditCardChargeList to Oracle, then replaces its expense lines,
    ''' item lines and item group lines in three separate passes over the whole list. Every
    ''' parent row is written before any child row. The child passes run for every charge in the
    ''' list, including any whose own UPDATE or INSERT failed in the first pass. Each statement
    ''' uses the class-level oConnOracle, which this method never opens, so it has to be open
    ''' before the call. This method opens no transaction of its own.
    ''' </summary>
    Private Sub OraclePopulate(_creditCardChargeList As List(Of CreditCardCharge))

        ' Query holds only the existence-lookup text. It is assigned the same SQL before each
        ' lookup and is not used by any UPDATE or INSERT.
        Dim Query As String = ""
        ' commandText_Renamed collects the full SQL text of whichever statement is being built, in
        ' the parent loop and in every child pass. Each builder resets it to its own INSERT or
        ' UPDATE prefix before appending, so it never mixes two statements in one execution.
        Dim commandText_Renamed As String = ""
        ' sqlFieldList collects the comma-separated column names for every INSERT in this method.
        ' The UPDATE branch does not use it and builds its SET list directly in
        ' commandText_Renamed.
        Dim sqlFieldList As String = ""
        ' sqlValueList holds the matching ":name" placeholders in the same order as sqlFieldList.
        ' The nth column therefore lines up with the nth placeholder and with the nth parameter
        ' added to the command.
        Dim sqlValueList As String = ""
        ' count is declared once, outside the loop, and is only reassigned when the existence
        ' lookup runs. When gSupportUserDataField is False, gAppendData is not empty and no
        ' refresh is writing, no lookup runs. The UPDATE or INSERT choice then uses the value left
        ' over from the previous charge, or 0 for the first charge, which selects INSERT.
        Dim count As Object = 0

        ' Each charge is handled in its own Try, so a failing charge is logged and recorded,
        ' and the loop moves on to the next charge.
        For Each oCreditCardCharge As CreditCardCharge In _creditCardChargeList

            ' A cancel inside this Try leaves through Exit Sub, not through the Catch, so a
            ' cancelled charge is neither logged nor passed to NewError.
            Try
                ' The same status text is raised for every charge, before the progress counter
                ' moves and before the cancel check.
                RaiseEvent StatusEvent("Sending to database: CreditCardCharge")
                ' gRecordSent is raised before the cancel check, so the progress shown
                ' includes the charge that is abandoned on cancel.
                gRecordSent = gRecordSent + 1
                ' gRecordSent and gtotalRecord are not declared or reset in this method, so
                ' progress is cumulative across whatever else advances gRecordSent. For example,
                ' if gRecordSent was 4 and gtotalRecord is 10, the first charge reports 5 of 10.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Cancellation is checked once per charge, after the progress counter has
                ' already been advanced for it. Exiting here also skips all three child
                ' passes, so charges already written in this pass keep their old child lines.
                If gCancel = True Then
                    ' CancelEvent is raised before returning so listeners learn the run stopped.
                    ' Rows already written by earlier charges in this loop stay in the table.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The existence lookup runs only when gSupportUserDataField is True,
                ' gAppendData is empty or a refresh is writing. Or, unlike OrElse, evaluates both
                ' operands.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) never returns NULL. It gives 0 when no row has this TxnID and
                    ' the number of matching rows otherwise.
                    Query = "SELECT COUNT(*) FROM creditcardcharge WHERE TxnID = :TxnID"

                    ' commandOracle is a class-level field, not a local. It is replaced by a
                    ' new command for each statement in this method.
                    commandOracle = New OracleCommand(Query, oConnOracle)
                    ' The parameter name matches the :TxnID placeholder. With a single parameter,
                    ' positional and by-name binding give the same result.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", oCreditCardCharge.TxnID))
                    ' ExecuteScalar returns the first column of the first row, here the COUNT
                    ' value boxed into an Object, and count keeps it for the branch below.
                    count = commandOracle.ExecuteScalar
                    ' The lookup command is disposed before commandOracle is pointed at the UPDATE
                    ' or INSERT command that follows.
                    commandOracle.Dispose()

                End If

                ' count is an Object, so this comparison is late bound and takes whatever
                ' numeric type ExecuteScalar returned. Any value above 0 selects UPDATE. If
                ' several rows share this TxnID, the UPDATE's WHERE matches all of them.
                If count > 0 Then

                    ' The prefix is spelled exactly "UPDATE creditcardcharge Set ", with that case
                    ' and trailing space. The Replace further down searches for this exact text
                    ' followed by a comma, so the two must change together.
                    commandText_Renamed = "UPDATE creditcardcharge Set "

                    ' A new command is created for every statement. Parameters.Clear runs on
                    ' an empty collection, so no parameter carries over from the lookup
                    ' command.
                    commandOracle = New OracleCommand

                    ' Everything inside this With block works on the UPDATE command just created,
                    ' not on the disposed lookup command.
                    With commandOracle
                        ' OracleCommand binds parameters by position unless BindByName is set,
                        ' and it is not set here. Each parameter is therefore added in the
                        ' same step that appends its placeholder, so the Parameters order
                        ' matches the placeholder order in the text. Keep every new column as
                        ' a paired Add and text append, and keep TxnID added last so it lines
                        ' up with the WHERE placeholder.
                        .Parameters.Clear()

                        ' TimeCreated is the first SET column and the only one appended
                        ' without a leading comma. Every later column starts with "," and
                        ' relies on an earlier column having opened the list. A column moved
                        ' ahead of this one has to take over the no-comma form. Empty source
                        ' values leave their column out of the SET list entirely, so an UPDATE
                        ' never clears a stored value: a field that became empty in the source
                        ' keeps its old value in Oracle.
                        If Not oCreditCardCharge.TimeCreated = "" Then
                            ' Convert.ToDateTime parses with the current culture. A string it
                            ' cannot parse throws, and the Catch below logs it and skips this
                            ' charge, so neither the UPDATE nor the INSERT runs for it.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oCreditCardCharge.TimeCreated)))
                            ' With TimeCreated present, the text becomes "UPDATE creditcardcharge
                            ' Set TimeCreated=:TimeCreated", and every later column is added after
                            ' a comma.
                            commandText_Renamed = commandText_Renamed & "TimeCreated=:TimeCreated"
                        End If
                        ' TimeModified goes through the same DateTime conversion as TimeCreated,
                        ' so the parameter carries a DateTime value rather than the source text.
                        If Not oCreditCardCharge.TimeModified = "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oCreditCardCharge.TimeModified)))
                            commandText_Renamed = commandText_Renamed & ",TimeModified=:TimeModified"
                        End If
                        ' EditSequence is bound as the string the charge holds, with no
                        ' conversion.
                        If Not oCreditCardCharge.EditSequence = "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", oCreditCardCharge.EditSequence))
                            commandText_Renamed = commandText_Renamed & ",EditSequence=:EditSequence"
                        End If
                        ' TxnNumber is bound as the charge's string value. No numeric parsing
                        ' happens here, unlike Amount or ExchangeRate.
                        If Not oCreditCardCharge.TxnNumber = "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", oCreditCardCharge.TxnNumber))
                            commandText_Renamed = commandText_Renamed & ",TxnNumber=:TxnNumber"
                        End If
                        ' Each ListID and FullName pair is tested separately, so one half of a
                        ' reference can be written while the other is left out of the SET list.
                        If Not oCreditCardCharge.AccountRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", oCreditCardCharge.AccountRef_ListID))
                            commandText_Renamed = commandText_Renamed & ",AccountRef_ListID=:AccountRef_ListID"
                        End If
                        ' AccountRef_FullName is added only when it is non-empty, whether or not
                        ' AccountRef_ListID was written.
                        If Not oCreditCardCharge.AccountRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", oCreditCardCharge.AccountRef_FullName))
                            commandText_Renamed = commandText_Renamed & ",AccountRef_FullName=:AccountRef_FullName"
                        End If
                        ' The payee reference pair follows the same independent empty test as the
                        ' account pair above.
                        If Not oCreditCardCharge.PayeeEntityRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", oCreditCardCharge.PayeeEntityRef_ListID))
                            commandText_Renamed = commandText_Renamed & ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                        End If
                        ' PayeeEntityRef_FullName is bound as text, unchanged.
                        If Not oCreditCardCharge.PayeeEntityRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", oCreditCardCharge.PayeeEntityRef_FullName))
                            commandText_Renamed = commandText_Renamed & ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                        End If
                        ' TxnDate uses the same DateTime conversion as TimeCreated. A value that
                        ' cannot be parsed ends this charge's statement in the Catch below, before
                        ' any SQL runs.
                        If Not oCreditCardCharge.TxnDate = "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(oCreditCardCharge.TxnDate)))
                            commandText_Renamed = commandText_Renamed & ",TxnDate=:TxnDate"
                        End If
                        ' Amount is tested for emptiness as text before it is parsed, so an empty
                        ' Amount skips the column instead of causing a conversion error.
                        If Not oCreditCardCharge.Amount = "" Then
                            ' Convert.ToDecimal uses the invariant culture's separators. For
                            ' example, "12.50" becomes 12.50 on any machine. A parse failure is
                            ' handled like the date case above.
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(oCreditCardCharge.Amount, Globalization.CultureInfo.InvariantCulture)))
                            commandText_Renamed = commandText_Renamed & ",Amount=:Amount"
                        End If
                        ' The currency reference pair is written independently, like the other
                        ' ListID and FullName pairs.
                        If Not oCreditCardCharge.CurrencyRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", oCreditCardCharge.CurrencyRef_ListID))
                            commandText_Renamed = commandText_Renamed & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        ' CurrencyRef_FullName is bound as text, unchanged.
                        If Not oCreditCardCharge.CurrencyRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", oCreditCardCharge.CurrencyRef_FullName))
                            commandText_Renamed = commandText_Renamed & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is parsed with InvariantCulture, so "1.25" binds as the
                        ' decimal 1.25 whatever the machine's regional settings.
                        If Not oCreditCardCharge.ExchangeRate = "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(oCreditCardCharge.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            commandText_Renamed = commandText_Renamed & ",ExchangeRate=:ExchangeRate"
                        End If
                        ' AmountInHomeCurrency is parsed the same way. For example, "100.00" binds
                        ' as the decimal 100.00.
                        If Not oCreditCardCharge.AmountInHomeCurrency = "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(oCreditCardCharge.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            commandText_Renamed = commandText_Renamed & ",AmountInHomeCurrency=:AmountInHomeCurrency"
                        End If
                        ' RefNumber is bound as text, without any numeric conversion.
                        If Not oCreditCardCharge.RefNumber = "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", oCreditCardCharge.RefNumber))
                            commandText_Renamed = commandText_Renamed & ",RefNumber=:RefNumber"
                        End If
                        ' Memo is bound as the charge's string, unchanged.
                        If Not oCreditCardCharge.Memo = "" Then
                            .Parameters.Add(New OracleParameter("Memo", oCreditCardCharge.Memo))
                            commandText_Renamed = commandText_Renamed & ",Memo=:Memo"
                        End If
                        ' IsTaxIncluded is bound as its string value. No Boolean conversion is
                        ' applied.
                        If Not oCreditCardCharge.IsTaxIncluded = "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", oCreditCardCharge.IsTaxIncluded))
                            commandText_Renamed = commandText_Renamed & ",IsTaxIncluded=:IsTaxIncluded"
                        End If
                        ' The sales tax code reference pair is written independently, with a
                        ' separate empty test for each half.
                        If Not oCreditCardCharge.SalesTaxCodeRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oCreditCardCharge.SalesTaxCodeRef_ListID))
                            commandText_Renamed = commandText_Renamed & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If
                        ' SalesTaxCodeRef_FullName is bound as text, unchanged.
                        If Not oCreditCardCharge.SalesTaxCodeRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oCreditCardCharge.SalesTaxCodeRef_FullName))
                            commandText_Renamed = commandText_Renamed & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID is passed through as the charge's string, unparsed.
                        If Not oCreditCardCharge.ExternalGUID = "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", oCreditCardCharge.ExternalGUID))
                            commandText_Renamed = commandText_Renamed & ",ExternalGUID=:ExternalGUID"
                        End If

                        ' LSData is written on every UPDATE, always with an empty string,
                        ' whatever the charge holds. The INSERT below never names LSData, so a
                        ' new row gets whatever the table supplies for that column.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        ' LSData is appended unconditionally, so the SET list always holds at
                        ' least one column, even when every optional field on the charge is empty.
                        commandText_Renamed = commandText_Renamed & ",LSData=:LSData"
                        ' When TimeCreated is empty, the text at this point reads "UPDATE
                        ' creditcardcharge Set ,TimeModified=...,LSData=:LSData". The Replace
                        ' turns "Set ," into "Set ". If every optional field is empty, "Set
                        ' ,LSData=:LSData" becomes "Set LSData=:LSData". With TimeCreated present
                        ' the search text is absent and nothing changes. Parameter order is
                        ' untouched either way.
                        commandText_Renamed = commandText_Renamed.Replace("UPDATE creditcardcharge Set ,", "UPDATE creditcardcharge Set ")

                        ' UserData is appended after the Replace, so its leading comma always
                        ' follows LSData. No gSupportUserDataField test applies here: a non-empty
                        ' UserData is always written.
                        If Not oCreditCardCharge.UserData = "" Then
                            .Parameters.Add(New OracleParameter("UserData", oCreditCardCharge.UserData))
                            commandText_Renamed = commandText_Renamed & ",UserData=:UserData"
                        End If

                        ' The WHERE clause must stay the last text appended, and its parameter
                        ' the last one added, to keep the positional binding in step with the
                        ' placeholders.
                        .Parameters.Add(New OracleParameter("TxnID", oCreditCardCharge.TxnID))
                        ' Worked example: a charge with TimeCreated and Amount set gives "UPDATE
                        ' creditcardcharge Set
                        ' TimeCreated=:TimeCreated,Amount=:Amount,LSData=:LSData WHERE
                        ' TxnID=:TxnID", with four parameters added in that same order.
                        commandText_Renamed = commandText_Renamed & " WHERE TxnID=:TxnID"

                        ' The connection is attached only after the text and parameters are
                        ' complete. The command runs on oConnOracle in whatever state it is in at
                        ' execution time.
                        .Connection = oConnOracle
                        ' CommandType.Text makes the built string run as SQL text rather than as a
                        ' stored procedure name.
                        .CommandType = CommandType.Text
                        .CommandText = commandText_Renamed
                    End With

                    ' gRowsUpdated moves only after ExecuteNonQuery returns, so a failed
                    ' UPDATE is never counted. It counts statements, not rows: one UPDATE
                    ' matching several rows adds 1.
                    Try
                        ' This Try has a Finally but no Catch. A failing UPDATE disposes the
                        ' command, then the exception carries on to the charge's Catch and the
                        ' gRowsUpdated line below is skipped.
                        commandOracle.ExecuteNonQuery()
                    Finally
                        commandOracle.Dispose()
                    End Try
                    GlobalVariable.gRowsUpdated += 1

                Else

                    ' ** perform INSERT ** '
                    sqlFieldList = ""
                    ' The field and value lists are declared once outside the loop. Both are
                    ' reset here so the previous statement's columns do not carry into this
                    ' INSERT.
                    sqlValueList = ""
                    ' The INSERT text is finished only after both lists are built, by joining this
                    ' prefix, the field list, " ) VALUES ( " and the placeholder list.
                    commandText_Renamed = "INSERT INTO creditcardcharge ( "

                    ' A new command is created because the previous one, either the lookup or the
                    ' last statement, has already been disposed.
                    commandOracle = New OracleCommand

                    With commandOracle
                        .Parameters.Clear()

                        ' The same positional binding rule applies as in the UPDATE:
                        ' parameters are added in the order their placeholders appear. TxnID
                        ' opens both lists without a comma, and every later column starts with
                        ' "," and relies on it.
                        If Not oCreditCardCharge.TxnID = "" Then
                            ' In the INSERT, TxnID is the first stored column and part of the row
                            ' data, whereas in the UPDATE it appears only in the WHERE clause.
                            .Parameters.Add(New OracleParameter("TxnID", oCreditCardCharge.TxnID))
                            sqlFieldList = sqlFieldList & "TxnID"
                            sqlValueList = sqlValueList & ":TxnID"
                        End If
                        ' TimeCreated follows TxnID and uses the same DateTime conversion as in
                        ' the UPDATE branch.
                        If Not oCreditCardCharge.TimeCreated = "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oCreditCardCharge.TimeCreated)))
                            sqlFieldList = sqlFieldList & ",TimeCreated"
                            sqlValueList = sqlValueList & ",:TimeCreated"
                        End If
                        ' The INSERT columns follow the UPDATE's order from here on, with TxnID
                        ' placed first and LSData left out.
                        If Not oCreditCardCharge.TimeModified = "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oCreditCardCharge.TimeModified)))
                            sqlFieldList = sqlFieldList & ",TimeModified"
                            sqlValueList = sqlValueList & ",:TimeModified"
                        End If
                        ' EditSequence is bound as text, as in the UPDATE.
                        If Not oCreditCardCharge.EditSequence = "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", oCreditCardCharge.EditSequence))
                            sqlFieldList = sqlFieldList & ",EditSequence"
                            sqlValueList = sqlValueList & ",:EditSequence"
                        End If
                        If Not oCreditCardCharge.TxnNumber = "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", oCreditCardCharge.TxnNumber))
                            sqlFieldList = sqlFieldList & ",TxnNumber"
                            sqlValueList = sqlValueList & ",:TxnNumber"
                        End If
                        ' Reference pairs are written independently, so an INSERT can name ListID
                        ' without FullName, or the reverse.
                        If Not oCreditCardCharge.AccountRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", oCreditCardCharge.AccountRef_ListID))
                            sqlFieldList = sqlFieldList & ",AccountRef_ListID"
                            sqlValueList = sqlValueList & ",:AccountRef_ListID"
                        End If
                        If Not oCreditCardCharge.AccountRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", oCreditCardCharge.AccountRef_FullName))
                            sqlFieldList = sqlFieldList & ",AccountRef_FullName"
                            sqlValueList = sqlValueList & ",:AccountRef_FullName"
                        End If
                        If Not oCreditCardCharge.PayeeEntityRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", oCreditCardCharge.PayeeEntityRef_ListID))
                            sqlFieldList = sqlFieldList & ",PayeeEntityRef_ListID"
                            sqlValueList = sqlValueList & ",:PayeeEntityRef_ListID"
                        End If
                        If Not oCreditCardCharge.PayeeEntityRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", oCreditCardCharge.PayeeEntityRef_FullName))
                            sqlFieldList = sqlFieldList & ",PayeeEntityRef_FullName"
                            sqlValueList = sqlValueList & ",:PayeeEntityRef_FullName"
                        End If
                        ' TxnDate is converted to DateTime here as well. A parse failure stops
                        ' this charge before the INSERT runs.
                        If Not oCreditCardCharge.TxnDate = "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(oCreditCardCharge.TxnDate)))
                            sqlFieldList = sqlFieldList & ",TxnDate"
                            sqlValueList = sqlValueList & ",:TxnDate"
                        End If
                        ' Amount is parsed with InvariantCulture, exactly as in the UPDATE branch.
                        If Not oCreditCardCharge.Amount = "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(oCreditCardCharge.Amount, Globalization.CultureInfo.InvariantCulture)))
                            sqlFieldList = sqlFieldList & ",Amount"
                            sqlValueList = sqlValueList & ",:Amount"
                        End If
                        If Not oCreditCardCharge.CurrencyRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", oCreditCardCharge.CurrencyRef_ListID))
                            sqlFieldList = sqlFieldList & ",CurrencyRef_ListID"
                            sqlValueList = sqlValueList & ",:CurrencyRef_ListID"
                        End If
                        If Not oCreditCardCharge.CurrencyRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", oCreditCardCharge.CurrencyRef_FullName))
                            sqlFieldList = sqlFieldList & ",CurrencyRef_FullName"
                            sqlValueList = sqlValueList & ",:CurrencyRef_FullName"
                        End If
                        ' ExchangeRate and AmountInHomeCurrency below are parsed the same way as
                        ' Amount.
                        If Not oCreditCardCharge.ExchangeRate = "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(oCreditCardCharge.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            sqlFieldList = sqlFieldList & ",ExchangeRate"
                            sqlValueList = sqlValueList & ",:ExchangeRate"
                        End If
                        If Not oCreditCardCharge.AmountInHomeCurrency = "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(oCreditCardCharge.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            sqlFieldList = sqlFieldList & ",AmountInHomeCurrency"
                            sqlValueList = sqlValueList & ",:AmountInHomeCurrency"
                        End If
                        If Not oCreditCardCharge.RefNumber = "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", oCreditCardCharge.RefNumber))
                            sqlFieldList = sqlFieldList & ",RefNumber"
                            sqlValueList = sqlValueList & ",:RefNumber"
                        End If
                        If Not oCreditCardCharge.Memo = "" Then
                            .Parameters.Add(New OracleParameter("Memo", oCreditCardCharge.Memo))
                            sqlFieldList = sqlFieldList & ",Memo"
                            sqlValueList = sqlValueList & ",:Memo"
                        End If
                        ' IsTaxIncluded is bound as its string value, as in the UPDATE.
                        If Not oCreditCardCharge.IsTaxIncluded = "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", oCreditCardCharge.IsTaxIncluded))
                            sqlFieldList = sqlFieldList & ",IsTaxIncluded"
                            sqlValueList = sqlValueList & ",:IsTaxIncluded"
                        End If
                        If Not oCreditCardCharge.SalesTaxCodeRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oCreditCardCharge.SalesTaxCodeRef_ListID))
                            sqlFieldList = sqlFieldList & ",SalesTaxCodeRef_ListID"
                            sqlValueList = sqlValueList & ",:SalesTaxCodeRef_ListID"
                        End If
                        If Not oCreditCardCharge.SalesTaxCodeRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oCreditCardCharge.SalesTaxCodeRef_FullName))
                            sqlFieldList = sqlFieldList & ",SalesTaxCodeRef_FullName"
                            sqlValueList = sqlValueList & ",:SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID is passed through unchanged.
                        If Not oCreditCardCharge.ExternalGUID = "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", oCreditCardCharge.ExternalGUID))
                            sqlFieldList = sqlFieldList & ",ExternalGUID"
                            sqlValueList = sqlValueList & ",:ExternalGUID"
                        End If
                        ' UserData is the last INSERT column and is written only when non-empty.
                        ' It is not gated by gSupportUserDataField.
                        If Not oCreditCardCharge.UserData = "" Then
                            .Parameters.Add(New OracleParameter("UserData", oCreditCardCharge.UserData))
                            sqlFieldList = sqlFieldList & ",UserData"
                            sqlValueList = sqlValueList & ",:UserData"
                        End If

                        ' Worked example: a charge with only TxnID and Amount set yields
                        ' "INSERT INTO creditcardcharge ( TxnID,Amount ) VALUES (
                        ' :TxnID,:Amount )". Columns with empty source values are simply not
                        ' named.
                        commandText_Renamed = commandText_Renamed & sqlFieldList & " ) VALUES ( " & sqlValueList & " )"
                        ' The connection and command type are set the same way as for the UPDATE,
                        ' after the text is complete.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = commandText_Renamed
                    End With

                    Try
                        ' Any error Oracle reports for this INSERT, such as a constraint
                        ' violation, surfaces here as an exception. The Finally disposes the
                        ' command and the exception reaches the charge's Catch.
                        commandOracle.ExecuteNonQuery()
                    Finally
                        commandOracle.Dispose()
                    End Try
                    ' gRowsAdded moves only after a successful INSERT, so it never counts a
                    ' failed insert.
                    GlobalVariable.gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The logged SQL carries placeholders only, so column names appear but bound
                ' values do not. commandText_Renamed is assigned only once a statement starts
                ' being built. If the failure comes earlier, for example in the existence
                ' lookup, it still holds the previous charge's statement, or is empty for the
                ' first charge.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oCreditCardCharge.TxnID & ". " & commandText_Renamed & " " & ex.Message, gMyName, False)
                ' Besides the log entry, the failure is recorded through NewError under
                ' TableNameQB with the charge's TxnID.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, oCreditCardCharge.TxnID, Nothing)
            End Try
        Next oCreditCardCharge

        ' When gSupportSubTablesPopulate is False, all child tables are skipped, but the
        ' parent rows written above remain.
        If gSupportSubTablesPopulate = False Then
            ' This return is not a cancel, so no CancelEvent is raised. The parent rows and their
            ' counters stay as the first loop left them.
            Exit Sub
        End If

        'expenseLineRet
        For Each oCreditCardCharge As CreditCardCharge In _creditCardChargeList
            ' For a charge whose expense line list is empty, the Else below only deletes the
            ' expense lines already stored for it.
            If oCreditCardCharge.expenseLineRetList.Count > 0 Then
                ' In each child pass, cancellation is checked once per charge and only for
                ' charges that have lines of this kind, never between individual lines.
                If gCancel = True Then
                    ' The same CancelEvent as in the parent loop tells listeners the run stopped,
                    ' this time part-way through the expense pass.
                    RaiseEvent CancelEvent()
                    ' Leaving here ends the expense pass part-way. Earlier charges already have
                    ' their new expense lines, this and later charges keep their old ones, and the
                    ' item and group passes do not run at all.
                    Exit Sub
                End If
                ' Removing the stored lines before inserting the new ones makes this pass a
                ' replace rather than an append. The call sits outside the per-line Try, so an
                ' exception from it leaves the method and stops all remaining passes. If an
                ' insert below fails, the lines deleted here are not put back.
                DeleteChildRecordFromDB("expenselineret", oCreditCardCharge.TxnID)
                ' The status label changes to the expense pass only after this charge's stored
                ' expense lines have already been deleted.
                RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                ' gCount and gCountDetails restart for each charge. RecordEvent therefore
                ' reports progress within one charge's lines, for example 2 of 5, not across
                ' the whole list.
                Dim gCount As Int64 = 0
                ' gCountDetails is this charge's line count, and gCount runs from 1 up to it, one
                ' step per line.
                Dim gCountDetails As Int64 = oCreditCardCharge.expenseLineRetList.Count
                ' Lines are inserted in the order they appear in the charge's list.
                For Each expenseLine As ExpenseLineRet In oCreditCardCharge.expenseLineRetList
                    Try
                        ' gCount is advanced before the INSERT is attempted, so a line that then
                        ' fails still counts toward progress.
                        gCount += 1
                        ' For example, the third of five lines raises RecordEvent(3, 5).
                        RaiseEvent RecordEvent(gCount, gCountDetails)

                        ' The lists are shared with the parent pass and every earlier line, so
                        ' they are reset before each line's INSERT.
                        sqlFieldList = ""
                        sqlValueList = ""
                        ' Each expense line gets its own INSERT, built from scratch on this
                        ' prefix.
                        commandText_Renamed = "INSERT INTO expenselineret ( "

                        ' commandOracle is overwritten for each line. The Catch below disposes
                        ' whichever command the field holds when an error occurs.
                        commandOracle = New OracleCommand
                        With commandOracle
                            .Parameters.Clear()

                            ' TxnLineID opens both lists without a leading comma, in the same
                            ' way TxnID does for the charge. Every later column relies on it.
                            If Not expenseLine.TxnLineID = "" Then
                                ' TxnLineID is bound as text, unconverted.
                                .Parameters.Add(New OracleParameter("TxnLineID", expenseLine.TxnLineID))
                                sqlFieldList = sqlFieldList & "TxnLineID"
                                sqlValueList = sqlValueList & ":TxnLineID"
                            End If
                            ' The account reference pair is written independently, each half only
                            ' when it is non-empty.
                            If Not expenseLine.AccountRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("AccountRef_ListID", expenseLine.AccountRef_ListID))
                                sqlFieldList = sqlFieldList & ",AccountRef_ListID"
                                sqlValueList = sqlValueList & ",:AccountRef_ListID"
                            End If
                            If Not expenseLine.AccountRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("AccountRef_FullName", expenseLine.AccountRef_FullName))
                                sqlFieldList = sqlFieldList & ",AccountRef_FullName"
                                sqlValueList = sqlValueList & ",:AccountRef_FullName"
                            End If
                            ' Amount is parsed with InvariantCulture. A parse failure lands in
                            ' this line's Catch, so only this line is skipped and lines already
                            ' inserted for the charge remain.
                            If Not expenseLine.Amount = "" Then
                                .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(expenseLine.Amount, Globalization.CultureInfo.InvariantCulture)))
                                sqlFieldList = sqlFieldList & ",Amount"
                                sqlValueList = sqlValueList & ",:Amount"
                            End If
                            ' Memo is bound as text, unchanged.
                            If Not expenseLine.Memo = "" Then
                                .Parameters.Add(New OracleParameter("Memo", expenseLine.Memo))
                                sqlFieldList = sqlFieldList & ",Memo"
                                sqlValueList = sqlValueList & ",:Memo"
                            End If
                            ' The customer, class, sales tax code and sales rep reference pairs
                            ' below each follow the same independent empty test.
                            If Not expenseLine.CustomerRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_ListID", expenseLine.CustomerRef_ListID))
                                sqlFieldList = sqlFieldList & ",CustomerRef_ListID"
                                sqlValueList = sqlValueList & ",:CustomerRef_ListID"
                            End If
                            If Not expenseLine.CustomerRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_FullName", expenseLine.CustomerRef_FullName))
                                sqlFieldList = sqlFieldList & ",CustomerRef_FullName"
                                sqlValueList = sqlValueList & ",:CustomerRef_FullName"
                            End If
                            If Not expenseLine.ClassRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_ListID", expenseLine.ClassRef_ListID))
                                sqlFieldList = sqlFieldList & ",ClassRef_ListID"
                                sqlValueList = sqlValueList & ",:ClassRef_ListID"
                            End If
                            If Not expenseLine.ClassRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_FullName", expenseLine.ClassRef_FullName))
                                sqlFieldList = sqlFieldList & ",ClassRef_FullName"
                                sqlValueList = sqlValueList & ",:ClassRef_FullName"
                            End If
                            If Not expenseLine.SalesTaxCodeRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", expenseLine.SalesTaxCodeRef_ListID))
                                sqlFieldList = sqlFieldList & ",SalesTaxCodeRef_ListID"
                                sqlValueList = sqlValueList & ",:SalesTaxCodeRef_ListID"
                            End If
                            If Not expenseLine.SalesTaxCodeRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", expenseLine.SalesTaxCodeRef_FullName))
                                sqlFieldList = sqlFieldList & ",SalesTaxCodeRef_FullName"
                                sqlValueList = sqlValueList & ",:SalesTaxCodeRef_FullName"
                            End If
                            ' BillableStatus is bound as the raw string the line holds.
                            If Not expenseLine.BillableStatus = "" Then
                                .Parameters.Add(New OracleParameter("BillableStatus", expenseLine.BillableStatus))
                                sqlFieldList = sqlFieldList & ",BillableStatus"
                                sqlValueList = sqlValueList & ",:BillableStatus"
                            End If
                            If Not expenseLine.SalesRepRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_ListID", expenseLine.SalesRepRef_ListID))
                                sqlFieldList = sqlFieldList & ",SalesRepRef_ListID"
                                sqlValueList = sqlValueList & ",:SalesRepRef_ListID"
                            End If
                            If Not expenseLine.SalesRepRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_FullName", expenseLine.SalesRepRef_FullName))
                                sqlFieldList = sqlFieldList & ",SalesRepRef_FullName"
                                sqlValueList = sqlValueList & ",:SalesRepRef_FullName"
                            End If
                            ' CustomField1 through CustomField15 are each added only when
                            ' non-empty, and always in numeric order, so the placeholder order
                            ' matches the parameter order.
                            If Not expenseLine.CustomField1 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField1", expenseLine.CustomField1))
                                sqlFieldList = sqlFieldList & ",CustomField1"
                                sqlValueList = sqlValueList & ",:CustomField1"
                            End If
                            If Not expenseLine.CustomField2 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", expenseLine.CustomField2))
                                sqlFieldList = sqlFieldList & ",CustomField2"
                                sqlValueList = sqlValueList & ",:CustomField2"
                            End If
                            If Not expenseLine.CustomField3 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", expenseLine.CustomField3))
                                sqlFieldList = sqlFieldList & ",CustomField3"
                                sqlValueList = sqlValueList & ",:CustomField3"
                            End If
                            If Not expenseLine.CustomField4 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", expenseLine.CustomField4))
                                sqlFieldList = sqlFieldList & ",CustomField4"
                                sqlValueList = sqlValueList & ",:CustomField4"
                            End If
                            If Not expenseLine.CustomField5 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", expenseLine.CustomField5))
                                sqlFieldList = sqlFieldList & ",CustomField5"
                                sqlValueList = sqlValueList & ",:CustomField5"
                            End If
                            If Not expenseLine.CustomField6 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", expenseLine.CustomField6))
                                sqlFieldList = sqlFieldList & ",CustomField6"
                                sqlValueList = sqlValueList & ",:CustomField6"
                            End If
                            If Not expenseLine.CustomField7 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", expenseLine.CustomField7))
                                sqlFieldList = sqlFieldList & ",CustomField7"
                                sqlValueList = sqlValueList & ",:CustomField7"
                            End If
                            If Not expenseLine.CustomField8 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", expenseLine.CustomField8))
                                sqlFieldList = sqlFieldList & ",CustomField8"
                                sqlValueList = sqlValueList & ",:CustomField8"
                            End If
                            If Not expenseLine.CustomField9 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", expenseLine.CustomField9))
                                sqlFieldList = sqlFieldList & ",CustomField9"
                                sqlValueList = sqlValueList & ",:CustomField9"
                            End If
                            If Not expenseLine.CustomField10 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", expenseLine.CustomField10))
                                sqlFieldList = sqlFieldList & ",CustomField10"
                                sqlValueList = sqlValueList & ",:CustomField10"
                            End If
                            If Not expenseLine.CustomField11 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", expenseLine.CustomField11))
                                sqlFieldList = sqlFieldList & ",CustomField11"
                                sqlValueList = sqlValueList & ",:CustomField11"
                            End If
                            If Not expenseLine.CustomField12 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", expenseLine.CustomField12))
                                sqlFieldList = sqlFieldList & ",CustomField12"
                                sqlValueList = sqlValueList & ",:CustomField12"
                            End If
                            If Not expenseLine.CustomField13 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", expenseLine.CustomField13))
                                sqlFieldList = sqlFieldList & ",CustomField13"
                                sqlValueList = sqlValueList & ",:CustomField13"
                            End If
                            If Not expenseLine.CustomField14 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", expenseLine.CustomField14))
                                sqlFieldList = sqlFieldList & ",CustomField14"
                                sqlValueList = sqlValueList & ",:CustomField14"
                            End If
                            If Not expenseLine.CustomField15 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", expenseLine.CustomField15))
                                sqlFieldList = sqlFieldList & ",CustomField15"
                                sqlValueList = sqlValueList & ",:CustomField15"
                            End If
                            ' This method never copies the charge's TxnID into a line row.
                            ' PARENT_IDKEY, as held on the line object, is the only parent
                            ' column written, and it is left out when empty.
                            If Not expenseLine.PARENT_IDKEY = "" Then
                                .Parameters.Add(New OracleParameter("PARENT_IDKEY", expenseLine.PARENT_IDKEY))
                                sqlFieldList = sqlFieldList & ",PARENT_IDKEY"
                                sqlValueList = sqlValueList & ",:PARENT_IDKEY"
                            End If
                            ' SeqNum is bound as the string the line holds, with no numeric
                            ' conversion, unlike Amount.
                            If Not CStr(expenseLine.SeqNum) = "" Then
                                ' The emptiness test runs on CStr of SeqNum, but the parameter
                                ' receives the property value itself. The bound value therefore
                                ' has whatever type SeqNum is declared with.
                                .Parameters.Add(New OracleParameter("SeqNum", expenseLine.SeqNum))
                                sqlFieldList = sqlFieldList & ",SeqNum"
                                sqlValueList = sqlValueList & ",:SeqNum"
                            End If
                            ' Worked example: a line with TxnLineID, Amount and SeqNum set
                            ' yields "INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum )
                            ' VALUES ( :TxnLineID,:Amount,:SeqNum )".
                            commandText_Renamed = commandText_Renamed & sqlFieldList & " ) VALUES ( " & sqlValueList & " )"
                            ' The connection, command type and text are set last, as in the parent
                            ' statements.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = commandText_Renamed
                        End With
                        ' The success path disposes the command right after the INSERT. If the
                        ' INSERT throws, the Catch disposes it instead.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()

                    Catch ex As Exception
                        ' The success-path Dispose was skipped when the error occurred, so the
                        ' command that commandOracle holds is disposed here.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' A failing line is logged and skipped. The other lines of the same
                        ' charge are still inserted.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & expenseLine.TxnLineID & ". " & commandText_Renamed & " " & ex.Message, gMyName, False)
                        ' The error is recorded under the label "ExpenseLineRet" and keyed by the
                        ' line's TxnLineID, not by the charge's TxnID.
                        NewError("ExpenseLineRet", "Populating Oracle  db", ex.Message, expenseLine.TxnLineID, Nothing)
                    End Try

                Next expenseLine
            Else
                ' This Else delete runs even for charges that never had expense lines. It sits
                ' outside any Try, so an exception from it ends the method.
                DeleteChildRecordFromDB("expenselineret", oCreditCardCharge.TxnID)
            End If
        Next oCreditCardCharge


        'itemLineRet
        For Each oCreditCardCharge As CreditCardCharge In _creditCardChargeList
            ' As with expense lines, a charge with no item lines only has the item lines stored
            ' under its TxnID deleted, in the Else below.
            If oCreditCardCharge.itemLineRetList.Count > 0 Then
                ' Cancellation in the item pass is checked only for charges that have item lines.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    ' Leaving here skips the group pass and leaves the remaining charges with
                    ' their stored item lines.
                    Exit Sub
                End If
                ' This pass runs before the group pass, which also inserts into itemlineret.
                ' The delete here is keyed on the charge's TxnID. The group pass clears
                ' itemlineret with each group line's TxnLineID instead.
                DeleteChildRecordFromDB("itemlineret", oCreditCardCharge.TxnID)
                ' The status label is raised after this charge's item lines have already been
                ' deleted.
                RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                ' gCount and gCountDetails are local to this block, separate from the expense
                ' pass's variables of the same names.
                Dim gCount As Int64 = 0
                Dim gCountDetails As Int64 = oCreditCardCharge.itemLineRetList.Count
                ' Item lines are inserted in list order, one INSERT each.
                For Each itemLine As ItemLineRet In oCreditCardCharge.itemLineRetList
                    Try
                        gCount += 1
                        ' Progress restarts for each charge and counts only this charge's
                        ' top-level item lines.
                        RaiseEvent RecordEvent(gCount, gCountDetails)

                        ' Both lists are cleared so that columns from the previous item line or
                        ' pass do not leak into this INSERT.
                        sqlFieldList = ""
                        sqlValueList = ""
                        ' Top-level item lines go into itemlineret, the same table the group pass
                        ' later writes its sub-lines to.
                        commandText_Renamed = "INSERT INTO itemlineret ( "

                        ' A new command is created for each item line, and each one is disposed
                        ' before the next is created.
                        commandOracle = New OracleCommand
                        With commandOracle
                            .Parameters.Clear()

                            ' TxnLineID opens both lists without a leading comma, and every later
                            ' column relies on it.
                            If Not itemLine.TxnLineID = "" Then
                                .Parameters.Add(New OracleParameter("TxnLineID", itemLine.TxnLineID))
                                sqlFieldList = sqlFieldList & "TxnLineID"
                                sqlValueList = sqlValueList & ":TxnLineID"
                            End If
                            ' The item reference pair is written independently, each half only
                            ' when it is non-empty.
                            If Not itemLine.ItemRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("ItemRef_ListID", itemLine.ItemRef_ListID))
                                sqlFieldList = sqlFieldList & ",ItemRef_ListID"
                                sqlValueList = sqlValueList & ",:ItemRef_ListID"
                            End If
                            If Not itemLine.ItemRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("ItemRef_FullName", itemLine.ItemRef_FullName))
                                sqlFieldList = sqlFieldList & ",ItemRef_FullName"
                                sqlValueList = sqlValueList & ",:ItemRef_FullName"
                            End If
                            If Not itemLine.SalesRepRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_ListID", itemLine.SalesRepRef_ListID))
                                sqlFieldList = sqlFieldList & ",SalesRepRef_ListID"
                                sqlValueList = sqlValueList & ",:SalesRepRef_ListID"
                            End If
                            If Not itemLine.SalesRepRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_FullName", itemLine.SalesRepRef_FullName))
                                sqlFieldList = sqlFieldList & ",SalesRepRef_FullName"
                                sqlValueList = sqlValueList & ",:SalesRepRef_FullName"
                            End If
                            ' The inventory site and site location reference pairs each follow the
                            ' same independent empty test.
                            If Not itemLine.InvSiteRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("InvSiteRef_ListID", itemLine.InvSiteRef_ListID))
                                sqlFieldList = sqlFieldList & ",InvSiteRef_ListID"
                                sqlValueList = sqlValueList & ",:InvSiteRef_ListID"
                            End If
                            If Not itemLine.InvSiteRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("InvSiteRef_FullName", itemLine.InvSiteRef_FullName))
                                sqlFieldList = sqlFieldList & ",InvSiteRef_FullName"
                                sqlValueList = sqlValueList & ",:InvSiteRef_FullName"
                            End If
                            If Not itemLine.InvSiteLocRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", itemLine.InvSiteLocRef_ListID))
                                sqlFieldList = sqlFieldList & ",InvSiteLocRef_ListID"
                                sqlValueList = sqlValueList & ",:InvSiteLocRef_ListID"
                            End If
                            If Not itemLine.InvSiteLocRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", itemLine.InvSiteLocRef_FullName))
                                sqlFieldList = sqlFieldList & ",InvSiteLocRef_FullName"
                                sqlValueList = sqlValueList & ",:InvSiteLocRef_FullName"
                            End If
                            ' SerialNumber and LotNumber are bound as text, unchanged.
                            If Not itemLine.SerialNumber = "" Then
                                .Parameters.Add(New OracleParameter("SerialNumber", itemLine.SerialNumber))
                                sqlFieldList = sqlFieldList & ",SerialNumber"
                                sqlValueList = sqlValueList & ",:SerialNumber"
                            End If
                            If Not itemLine.LotNumber = "" Then
                                .Parameters.Add(New OracleParameter("LotNumber", itemLine.LotNumber))
                                sqlFieldList = sqlFieldList & ",LotNumber"
                                sqlValueList = sqlValueList & ",:LotNumber"
                            End If
                            If Not itemLine.Desc = "" Then
                                ' DESC is an SQL keyword, so the column and placeholder are
                                ' Description while the property is Desc. The parameter name,
                                ' column and placeholder must stay in step.
                                .Parameters.Add(New OracleParameter("Description", itemLine.Desc))
                                sqlFieldList = sqlFieldList & ",Description"
                                sqlValueList = sqlValueList & ",:Description"
                            End If
                            If Not itemLine.Quantity = "" Then
                                ' Quantity is parsed with Convert.ToDecimal, under the same
                                ' culture rule as Amount. A parse failure skips this line
                                ' only.
                                .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemLine.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                sqlFieldList = sqlFieldList & ",Quantity"
                                sqlValueList = sqlValueList & ",:Quantity"
                            End If
                            ' UnitOfMeasure is bound as text, with no lookup or conversion.
                            If Not itemLine.UnitOfMeasure = "" Then
                                .Parameters.Add(New OracleParameter("UnitOfMeasure", itemLine.UnitOfMeasure))
                                sqlFieldList = sqlFieldList & ",UnitOfMeasure"
                                sqlValueList = sqlValueList & ",:UnitOfMeasure"
                            End If
                            If Not itemLine.OverrideUOMSetRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", itemLine.OverrideUOMSetRef_ListID))
                                sqlFieldList = sqlFieldList & ",OverrideUOMSetRef_ListID"
                                sqlValueList = sqlValueList & ",:OverrideUOMSetRef_ListID"
                            End If
                            If Not itemLine.OverrideUOMSetRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", itemLine.OverrideUOMSetRef_FullName))
                                sqlFieldList = sqlFieldList & ",OverrideUOMSetRef_FullName"
                                sqlValueList = sqlValueList & ",:OverrideUOMSetRef_FullName"
                            End If
                            ' Cost is parsed with InvariantCulture. For example, "3.75" binds as
                            ' the decimal 3.75.
                            If Not itemLine.Cost = "" Then
                                .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(itemLine.Cost, Globalization.CultureInfo.InvariantCulture)))
                                sqlFieldList = sqlFieldList & ",Cost"
                                sqlValueList = sqlValueList & ",:Cost"
                            End If
                            ' Amount uses the same parse as Cost. A failure skips only this item
                            ' line.
                            If Not itemLine.Amount = "" Then
                                .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(itemLine.Amount, Globalization.CultureInfo.InvariantCulture)))
                                sqlFieldList = sqlFieldList & ",Amount"
                                sqlValueList = sqlValueList & ",:Amount"
                            End If
                            If Not itemLine.CustomerRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_ListID", itemLine.CustomerRef_ListID))
                                sqlFieldList = sqlFieldList & ",CustomerRef_ListID"
                                sqlValueList = sqlValueList & ",:CustomerRef_ListID"
                            End If
                            If Not itemLine.CustomerRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_FullName", itemLine.CustomerRef_FullName))
                                sqlFieldList = sqlFieldList & ",CustomerRef_FullName"
                                sqlValueList = sqlValueList & ",:CustomerRef_FullName"
                            End If
                            If Not itemLine.ClassRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_ListID", itemLine.ClassRef_ListID))
                                sqlFieldList = sqlFieldList & ",ClassRef_ListID"
                                sqlValueList = sqlValueList & ",:ClassRef_ListID"
                            End If
                            If Not itemLine.ClassRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_FullName", itemLine.ClassRef_FullName))
                                sqlFieldList = sqlFieldList & ",ClassRef_FullName"
                                sqlValueList = sqlValueList & ",:ClassRef_FullName"
                            End If
                            If Not itemLine.SalesTaxCodeRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", itemLine.SalesTaxCodeRef_ListID))
                                sqlFieldList = sqlFieldList & ",SalesTaxCodeRef_ListID"
                                sqlValueList = sqlValueList & ",:SalesTaxCodeRef_ListID"
                            End If
                            If Not itemLine.SalesTaxCodeRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", itemLine.SalesTaxCodeRef_FullName))
                                sqlFieldList = sqlFieldList & ",SalesTaxCodeRef_FullName"
                                sqlValueList = sqlValueList & ",:SalesTaxCodeRef_FullName"
                            End If
                            ' BillableStatus is bound as the raw string.
                            If Not itemLine.BillableStatus = "" Then
                                .Parameters.Add(New OracleParameter("BillableStatus", itemLine.BillableStatus))
                                sqlFieldList = sqlFieldList & ",BillableStatus"
                                sqlValueList = sqlValueList & ",:BillableStatus"
                            End If
                            ' LinkedTxnID and LinkedTxnLineID are bound as text when present.
                            ' Nothing here checks that the linked transaction exists.
                            If Not itemLine.LinkedTxnID = "" Then
                                .Parameters.Add(New OracleParameter("LinkedTxnID", itemLine.LinkedTxnID))
                                sqlFieldList = sqlFieldList & ",LinkedTxnID"
                                sqlValueList = sqlValueList & ",:LinkedTxnID"
                            End If
                            If Not itemLine.LinkedTxnLineID = "" Then
                                .Parameters.Add(New OracleParameter("LinkedTxnLineID", itemLine.LinkedTxnLineID))
                                sqlFieldList = sqlFieldList & ",LinkedTxnLineID"
                                sqlValueList = sqlValueList & ",:LinkedTxnLineID"
                            End If
                            ' The fifteen custom fields are added in numeric order, each only when
                            ' non-empty.
                            If Not itemLine.CustomField1 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField1", itemLine.CustomField1))
                                sqlFieldList = sqlFieldList & ",CustomField1"
                                sqlValueList = sqlValueList & ",:CustomField1"
                            End If
                            If Not itemLine.CustomField2 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", itemLine.CustomField2))
                                sqlFieldList = sqlFieldList & ",CustomField2"
                                sqlValueList = sqlValueList & ",:CustomField2"
                            End If
                            If Not itemLine.CustomField3 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", itemLine.CustomField3))
                                sqlFieldList = sqlFieldList & ",CustomField3"
                                sqlValueList = sqlValueList & ",:CustomField3"
                            End If
                            If Not itemLine.CustomField4 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", itemLine.CustomField4))
                                sqlFieldList = sqlFieldList & ",CustomField4"
                                sqlValueList = sqlValueList & ",:CustomField4"
                            End If
                            If Not itemLine.CustomField5 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", itemLine.CustomField5))
                                sqlFieldList = sqlFieldList & ",CustomField5"
                                sqlValueList = sqlValueList & ",:CustomField5"
                            End If
                            If Not itemLine.CustomField6 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", itemLine.CustomField6))
                                sqlFieldList = sqlFieldList & ",CustomField6"
                                sqlValueList = sqlValueList & ",:CustomField6"
                            End If
                            If Not itemLine.CustomField7 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", itemLine.CustomField7))
                                sqlFieldList = sqlFieldList & ",CustomField7"
                                sqlValueList = sqlValueList & ",:CustomField7"
                            End If
                            If Not itemLine.CustomField8 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", itemLine.CustomField8))
                                sqlFieldList = sqlFieldList & ",CustomField8"
                                sqlValueList = sqlValueList & ",:CustomField8"
                            End If
                            If Not itemLine.CustomField9 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", itemLine.CustomField9))
                                sqlFieldList = sqlFieldList & ",CustomField9"
                                sqlValueList = sqlValueList & ",:CustomField9"
                            End If
                            If Not itemLine.CustomField10 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", itemLine.CustomField10))
                                sqlFieldList = sqlFieldList & ",CustomField10"
                                sqlValueList = sqlValueList & ",:CustomField10"
                            End If
                            If Not itemLine.CustomField11 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", itemLine.CustomField11))
                                sqlFieldList = sqlFieldList & ",CustomField11"
                                sqlValueList = sqlValueList & ",:CustomField11"
                            End If
                            If Not itemLine.CustomField12 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", itemLine.CustomField12))
                                sqlFieldList = sqlFieldList & ",CustomField12"
                                sqlValueList = sqlValueList & ",:CustomField12"
                            End If
                            If Not itemLine.CustomField13 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", itemLine.CustomField13))
                                sqlFieldList = sqlFieldList & ",CustomField13"
                                sqlValueList = sqlValueList & ",:CustomField13"
                            End If
                            If Not itemLine.CustomField14 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", itemLine.CustomField14))
                                sqlFieldList = sqlFieldList & ",CustomField14"
                                sqlValueList = sqlValueList & ",:CustomField14"
                            End If
                            If Not itemLine.CustomField15 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", itemLine.CustomField15))
                                sqlFieldList = sqlFieldList & ",CustomField15"
                                sqlValueList = sqlValueList & ",:CustomField15"
                            End If
                            ' PARENT_IDKEY is taken from the item line object as it stands.
                            If Not itemLine.PARENT_IDKEY = "" Then
                                .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemLine.PARENT_IDKEY))
                                sqlFieldList = sqlFieldList & ",PARENT_IDKEY"
                                sqlValueList = sqlValueList & ",:PARENT_IDKEY"
                            End If
                            ' GroupPARENT_IDKEY is written only when the line holds a value.
                            ' Top-level item lines and group sub-lines share itemlineret and
                            ' this column list.
                            If Not itemLine.GroupPARENT_IDKEY = "" Then
                                .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", itemLine.GroupPARENT_IDKEY))
                                sqlFieldList = sqlFieldList & ",GroupPARENT_IDKEY"
                                sqlValueList = sqlValueList & ",:GroupPARENT_IDKEY"
                            End If
                            ' As in the expense pass, SeqNum is tested through CStr, but the
                            ' parameter gets the raw property value.
                            If Not CStr(itemLine.SeqNum) = "" Then
                                .Parameters.Add(New OracleParameter("SeqNum", itemLine.SeqNum))
                                sqlFieldList = sqlFieldList & ",SeqNum"
                                sqlValueList = sqlValueList & ",:SeqNum"
                            End If
                            ' Worked example: a line with TxnLineID, Quantity and PARENT_IDKEY
                            ' set yields "INSERT INTO itemlineret (
                            ' TxnLineID,Quantity,PARENT_IDKEY ) VALUES (
                            ' :TxnLineID,:Quantity,:PARENT_IDKEY )".
                            commandText_Renamed = commandText_Renamed & sqlFieldList & " ) VALUES ( " & sqlValueList & " )"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = commandText_Renamed
                        End With
                        ' On success the command is disposed on the next line. If the INSERT
                        ' fails, the Catch disposes it.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()

                    Catch ex As Exception
                        ' The command from the failed attempt is disposed here, because the
                        ' success-path Dispose did not run.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The logged text is this item line's INSERT with placeholders only. Bound
                        ' values are not included.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & itemLine.TxnLineID & ". " & commandText_Renamed & " " & ex.Message, gMyName, False)
                        ' Item line errors are recorded under "ItemLineRet", keyed by the line's
                        ' TxnLineID.
                        NewError("ItemLineRet", "Populating Oracle  db", ex.Message, itemLine.TxnLineID, Nothing)
                    End Try

                Next itemLine
            Else
                ' Charges with no top-level item lines still get their stored itemlineret rows
                ' under their TxnID deleted. This call is outside any Try.
                DeleteChildRecordFromDB("itemlineret", oCreditCardCharge.TxnID)
            End If
        Next oCreditCardCharge


        'itemGroupLineRet
        For Each oCreditCardCharge As CreditCardCharge In _creditCardChargeList
            ' As with the other passes, a charge with no group lines only has its stored group
            ' lines deleted, in the Else below.
            If oCreditCardCharge.itemGroupLineRetList.Count > 0 Then
                ' The cancel check in the group pass runs once per charge that has group lines.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    ' Leaving here leaves later charges with their stored group lines and
                    ' sub-lines unchanged.
                    Exit Sub
                End If
                ' Group lines for this charge are cleared once, before any group line is
                ' inserted. Each group line's sub-lines are cleared separately inside the loop
                ' below.
                DeleteChildRecordFromDB("itemgrouplineret", oCreditCardCharge.TxnID)
                ' The status label for this pass is "ItemGroupLine", which is also the table label
                ' used in NewError below.
                RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                ' Progress counts group lines only. Their sub-lines do not advance gCount.
                Dim gCount As Int64 = 0
                ' gCountDetails is the number of group lines on this charge. Sub-lines are not
                ' included.
                Dim gCountDetails As Int64 = oCreditCardCharge.itemGroupLineRetList.Count
                ' A group line and all of its sub-lines share one Try. A failure anywhere in
                ' that group is reported once, and the next group line is still processed.
                For Each itemGroupLine As ItemGroupLineRet In oCreditCardCharge.itemGroupLineRetList
                    ' One Try covers the group line INSERT, the sub-line delete and every sub-line
                    ' INSERT for this group line.
                    Try
                        ' gCount moves before the group line INSERT, so a failing group still
                        ' counts toward progress.
                        gCount += 1
                        RaiseEvent RecordEvent(gCount, gCountDetails)

                        ' The lists are cleared because they still hold the previous group line's,
                        ' or a sub-line's, columns.
                        sqlFieldList = ""
                        sqlValueList = ""
                        ' Group lines go into itemgrouplineret, and their sub-lines go into
                        ' itemlineret further down.
                        commandText_Renamed = "INSERT INTO itemgrouplineret ( "

                        ' A new command is created for the group line INSERT.
                        commandOracle = New OracleCommand
                        With commandOracle
                            .Parameters.Clear()

                            ' The same TxnLineID is used below as the key for deleting this
                            ' group's stored sub-lines from itemlineret.
                            If Not itemGroupLine.TxnLineID = "" Then
                                .Parameters.Add(New OracleParameter("TxnLineID", itemGroupLine.TxnLineID))
                                sqlFieldList = sqlFieldList & "TxnLineID"
                                sqlValueList = sqlValueList & ":TxnLineID"
                            End If
                            If Not itemGroupLine.ItemRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("ItemRef_ListID", itemGroupLine.ItemRef_ListID))
                                sqlFieldList = sqlFieldList & ",ItemRef_ListID"
                                sqlValueList = sqlValueList & ",:ItemRef_ListID"
                            End If
                            If Not itemGroupLine.ItemRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("ItemRef_FullName", itemGroupLine.ItemRef_FullName))
                                sqlFieldList = sqlFieldList & ",ItemRef_FullName"
                                sqlValueList = sqlValueList & ",:ItemRef_FullName"
                            End If
                            ' Group lines carry an ItemGroupRef pair alongside ItemRef, and each
                            ' half is written independently.
                            If Not itemGroupLine.ItemGroupRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", itemGroupLine.ItemGroupRef_ListID))
                                sqlFieldList = sqlFieldList & ",ItemGroupRef_ListID"
                                sqlValueList = sqlValueList & ",:ItemGroupRef_ListID"
                            End If
                            If Not itemGroupLine.ItemGroupRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", itemGroupLine.ItemGroupRef_FullName))
                                sqlFieldList = sqlFieldList & ",ItemGroupRef_FullName"
                                sqlValueList = sqlValueList & ",:ItemGroupRef_FullName"
                            End If
                            ' Desc is mapped to the Description column and placeholder, as for
                            ' item lines.
                            If Not itemGroupLine.Desc = "" Then
                                .Parameters.Add(New OracleParameter("Description", itemGroupLine.Desc))
                                sqlFieldList = sqlFieldList & ",Description"
                                sqlValueList = sqlValueList & ",:Description"
                            End If
                            ' Quantity is parsed with InvariantCulture. A failure skips this group
                            ' line and all of its sub-lines.
                            If Not itemGroupLine.Quantity = "" Then
                                .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemGroupLine.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                sqlFieldList = sqlFieldList & ",Quantity"
                                sqlValueList = sqlValueList & ",:Quantity"
                            End If
                            If Not itemGroupLine.UnitOfMeasure = "" Then
                                .Parameters.Add(New OracleParameter("UnitOfMeasure", itemGroupLine.UnitOfMeasure))
                                sqlFieldList = sqlFieldList & ",UnitOfMeasure"
                                sqlValueList = sqlValueList & ",:UnitOfMeasure"
                            End If
                            If Not itemGroupLine.OverrideUOMSetRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", itemGroupLine.OverrideUOMSetRef_ListID))
                                sqlFieldList = sqlFieldList & ",OverrideUOMSetRef_ListID"
                                sqlValueList = sqlValueList & ",:OverrideUOMSetRef_ListID"
                            End If
                            If Not itemGroupLine.OverrideUOMSetRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", itemGroupLine.OverrideUOMSetRef_FullName))
                                sqlFieldList = sqlFieldList & ",OverrideUOMSetRef_FullName"
                                sqlValueList = sqlValueList & ",:OverrideUOMSetRef_FullName"
                            End If
                            ' TotalAmount is parsed with InvariantCulture. Group lines write
                            ' TotalAmount and no Amount or Cost column.
                            If Not itemGroupLine.TotalAmount = "" Then
                                .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(itemGroupLine.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                sqlFieldList = sqlFieldList & ",TotalAmount"
                                sqlValueList = sqlValueList & ",:TotalAmount"
                            End If
                            ' The custom fields are added in numeric order, each only when
                            ' non-empty.
                            If Not itemGroupLine.CustomField1 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField1", itemGroupLine.CustomField1))
                                sqlFieldList = sqlFieldList & ",CustomField1"
                                sqlValueList = sqlValueList & ",:CustomField1"
                            End If
                            If Not itemGroupLine.CustomField2 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", itemGroupLine.CustomField2))
                                sqlFieldList = sqlFieldList & ",CustomField2"
                                sqlValueList = sqlValueList & ",:CustomField2"
                            End If
                            If Not itemGroupLine.CustomField3 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", itemGroupLine.CustomField3))
                                sqlFieldList = sqlFieldList & ",CustomField3"
                                sqlValueList = sqlValueList & ",:CustomField3"
                            End If
                            If Not itemGroupLine.CustomField4 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", itemGroupLine.CustomField4))
                                sqlFieldList = sqlFieldList & ",CustomField4"
                                sqlValueList = sqlValueList & ",:CustomField4"
                            End If
                            If Not itemGroupLine.CustomField5 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", itemGroupLine.CustomField5))
                                sqlFieldList = sqlFieldList & ",CustomField5"
                                sqlValueList = sqlValueList & ",:CustomField5"
                            End If
                            If Not itemGroupLine.CustomField6 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", itemGroupLine.CustomField6))
                                sqlFieldList = sqlFieldList & ",CustomField6"
                                sqlValueList = sqlValueList & ",:CustomField6"
                            End If
                            If Not itemGroupLine.CustomField7 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", itemGroupLine.CustomField7))
                                sqlFieldList = sqlFieldList & ",CustomField7"
                                sqlValueList = sqlValueList & ",:CustomField7"
                            End If
                            If Not itemGroupLine.CustomField8 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", itemGroupLine.CustomField8))
                                sqlFieldList = sqlFieldList & ",CustomField8"
                                sqlValueList = sqlValueList & ",:CustomField8"
                            End If
                            If Not itemGroupLine.CustomField9 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", itemGroupLine.CustomField9))
                                sqlFieldList = sqlFieldList & ",CustomField9"
                                sqlValueList = sqlValueList & ",:CustomField9"
                            End If
                            If Not itemGroupLine.CustomField10 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", itemGroupLine.CustomField10))
                                sqlFieldList = sqlFieldList & ",CustomField10"
                                sqlValueList = sqlValueList & ",:CustomField10"
                            End If
                            If Not itemGroupLine.CustomField11 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", itemGroupLine.CustomField11))
                                sqlFieldList = sqlFieldList & ",CustomField11"
                                sqlValueList = sqlValueList & ",:CustomField11"
                            End If
                            If Not itemGroupLine.CustomField12 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", itemGroupLine.CustomField12))
                                sqlFieldList = sqlFieldList & ",CustomField12"
                                sqlValueList = sqlValueList & ",:CustomField12"
                            End If
                            If Not itemGroupLine.CustomField13 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", itemGroupLine.CustomField13))
                                sqlFieldList = sqlFieldList & ",CustomField13"
                                sqlValueList = sqlValueList & ",:CustomField13"
                            End If
                            If Not itemGroupLine.CustomField14 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", itemGroupLine.CustomField14))
                                sqlFieldList = sqlFieldList & ",CustomField14"
                                sqlValueList = sqlValueList & ",:CustomField14"
                            End If
                            If Not itemGroupLine.CustomField15 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", itemGroupLine.CustomField15))
                                sqlFieldList = sqlFieldList & ",CustomField15"
                                sqlValueList = sqlValueList & ",:CustomField15"
                            End If
                            ' Group lines write PARENT_IDKEY but have no GroupPARENT_IDKEY column
                            ' in this list.
                            If Not itemGroupLine.PARENT_IDKEY = "" Then
                                .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemGroupLine.PARENT_IDKEY))
                                sqlFieldList = sqlFieldList & ",PARENT_IDKEY"
                                sqlValueList = sqlValueList & ",:PARENT_IDKEY"
                            End If
                            ' SeqNum follows the same CStr test and raw-value binding as in the
                            ' other passes.
                            If Not CStr(itemGroupLine.SeqNum) = "" Then
                                .Parameters.Add(New OracleParameter("SeqNum", itemGroupLine.SeqNum))
                                sqlFieldList = sqlFieldList & ",SeqNum"
                                sqlValueList = sqlValueList & ",:SeqNum"
                            End If
                            ' Worked example: a group line with TxnLineID, ItemGroupRef_ListID and
                            ' TotalAmount set yields "INSERT INTO itemgrouplineret (
                            ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                            ' :TxnLineID,:ItemGroupRef_ListID,:TotalAmount )".
                            commandText_Renamed = commandText_Renamed & sqlFieldList & " ) VALUES ( " & sqlValueList & " )"
                            ' The connection and type are set last, as in every other builder
                            ' here.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = commandText_Renamed
                        End With
                        ' A failure here skips the sub-line delete and inserts below and goes
                        ' straight to the Catch.
                        commandOracle.ExecuteNonQuery()
                        ' The group line row is written before its sub-lines are cleared and
                        ' inserted. A failure in the sub-lines leaves this row in place.
                        commandOracle.Dispose()

                        'itemlineret sub 
                        DeleteChildRecordFromDB("itemlineret", itemGroupLine.TxnLineID)
                        ' The delete just above clears itemlineret using the group line's
                        ' TxnLineID as the key. The sub-lines then go into itemlineret, the
                        ' same table the top-level item lines use, with the same column list.
                        ' Sub-lines raise no progress event and get no cancel check. They run
                        ' inside the group line's Try, so a failing sub-line skips the rest of
                        ' this group's sub-lines and is reported as a group line error. The
                        ' group line row inserted just before stays in place.
                        For Each itemLine As ItemLineRet In itemGroupLine.itemLineRetList

                            ' The lists are reset for each sub-line because they still hold
                            ' the group line's, or the previous sub-line's, columns.
                            sqlFieldList = ""
                            ' sqlValueList is cleared along with the field list, so the
                            ' placeholders stay paired with the columns.
                            sqlValueList = ""
                            ' Sub-lines use the same itemlineret prefix as top-level item lines.
                            commandText_Renamed = "INSERT INTO itemlineret ( "

                            ' The group line's command has already been disposed, so each sub-line
                            ' gets a new one.
                            commandOracle = New OracleCommand
                            With commandOracle
                                ' Clear runs on a new, empty command, so the sub-line's parameters
                                ' start from zero.
                                .Parameters.Clear()

                                ' Sub-line columns follow the exact order of the top-level item
                                ' line builder, so rows from both paths have the same shape in
                                ' itemlineret.
                                If Not itemLine.TxnLineID = "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", itemLine.TxnLineID))
                                    sqlFieldList = sqlFieldList & "TxnLineID"
                                    sqlValueList = sqlValueList & ":TxnLineID"
                                End If
                                ' Reference pairs are written independently here too, each half
                                ' only when non-empty.
                                If Not itemLine.ItemRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", itemLine.ItemRef_ListID))
                                    sqlFieldList = sqlFieldList & ",ItemRef_ListID"
                                    sqlValueList = sqlValueList & ",:ItemRef_ListID"
                                End If
                                If Not itemLine.ItemRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", itemLine.ItemRef_FullName))
                                    sqlFieldList = sqlFieldList & ",ItemRef_FullName"
                                    sqlValueList = sqlValueList & ",:ItemRef_FullName"
                                End If
                                If Not itemLine.SalesRepRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", itemLine.SalesRepRef_ListID))
                                    sqlFieldList = sqlFieldList & ",SalesRepRef_ListID"
                                    sqlValueList = sqlValueList & ",:SalesRepRef_ListID"
                                End If
                                If Not itemLine.SalesRepRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", itemLine.SalesRepRef_FullName))
                                    sqlFieldList = sqlFieldList & ",SalesRepRef_FullName"
                                    sqlValueList = sqlValueList & ",:SalesRepRef_FullName"
                                End If
                                If Not itemLine.InvSiteRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", itemLine.InvSiteRef_ListID))
                                    sqlFieldList = sqlFieldList & ",InvSiteRef_ListID"
                                    sqlValueList = sqlValueList & ",:InvSiteRef_ListID"
                                End If
                                If Not itemLine.InvSiteRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", itemLine.InvSiteRef_FullName))
                                    sqlFieldList = sqlFieldList & ",InvSiteRef_FullName"
                                    sqlValueList = sqlValueList & ",:InvSiteRef_FullName"
                                End If
                                If Not itemLine.InvSiteLocRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", itemLine.InvSiteLocRef_ListID))
                                    sqlFieldList = sqlFieldList & ",InvSiteLocRef_ListID"
                                    sqlValueList = sqlValueList & ",:InvSiteLocRef_ListID"
                                End If
                                If Not itemLine.InvSiteLocRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", itemLine.InvSiteLocRef_FullName))
                                    sqlFieldList = sqlFieldList & ",InvSiteLocRef_FullName"
                                    sqlValueList = sqlValueList & ",:InvSiteLocRef_FullName"
                                End If
                                If Not itemLine.SerialNumber = "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", itemLine.SerialNumber))
                                    sqlFieldList = sqlFieldList & ",SerialNumber"
                                    sqlValueList = sqlValueList & ",:SerialNumber"
                                End If
                                If Not itemLine.LotNumber = "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", itemLine.LotNumber))
                                    sqlFieldList = sqlFieldList & ",LotNumber"
                                    sqlValueList = sqlValueList & ",:LotNumber"
                                End If
                                If Not itemLine.Desc = "" Then
                                    .Parameters.Add(New OracleParameter("Description", itemLine.Desc))
                                    sqlFieldList = sqlFieldList & ",Description"
                                    sqlValueList = sqlValueList & ",:Description"
                                End If
                                ' Quantity is parsed with InvariantCulture. A failure ends this
                                ' group's sub-line loop at this sub-line.
                                If Not itemLine.Quantity = "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemLine.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    sqlFieldList = sqlFieldList & ",Quantity"
                                    sqlValueList = sqlValueList & ",:Quantity"
                                End If
                                If Not itemLine.UnitOfMeasure = "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", itemLine.UnitOfMeasure))
                                    sqlFieldList = sqlFieldList & ",UnitOfMeasure"
                                    sqlValueList = sqlValueList & ",:UnitOfMeasure"
                                End If
                                If Not itemLine.OverrideUOMSetRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", itemLine.OverrideUOMSetRef_ListID))
                                    sqlFieldList = sqlFieldList & ",OverrideUOMSetRef_ListID"
                                    sqlValueList = sqlValueList & ",:OverrideUOMSetRef_ListID"
                                End If
                                If Not itemLine.OverrideUOMSetRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", itemLine.OverrideUOMSetRef_FullName))
                                    sqlFieldList = sqlFieldList & ",OverrideUOMSetRef_FullName"
                                    sqlValueList = sqlValueList & ",:OverrideUOMSetRef_FullName"
                                End If
                                ' Cost and Amount below are parsed the same way as Quantity.
                                If Not itemLine.Cost = "" Then
                                    .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(itemLine.Cost, Globalization.CultureInfo.InvariantCulture)))
                                    sqlFieldList = sqlFieldList & ",Cost"
                                    sqlValueList = sqlValueList & ",:Cost"
                                End If
                                If Not itemLine.Amount = "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(itemLine.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    sqlFieldList = sqlFieldList & ",Amount"
                                    sqlValueList = sqlValueList & ",:Amount"
                                End If
                                If Not itemLine.CustomerRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", itemLine.CustomerRef_ListID))
                                    sqlFieldList = sqlFieldList & ",CustomerRef_ListID"
                                    sqlValueList = sqlValueList & ",:CustomerRef_ListID"
                                End If
                                If Not itemLine.CustomerRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", itemLine.CustomerRef_FullName))
                                    sqlFieldList = sqlFieldList & ",CustomerRef_FullName"
                                    sqlValueList = sqlValueList & ",:CustomerRef_FullName"
                                End If
                                If Not itemLine.ClassRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", itemLine.ClassRef_ListID))
                                    sqlFieldList = sqlFieldList & ",ClassRef_ListID"
                                    sqlValueList = sqlValueList & ",:ClassRef_ListID"
                                End If
                                If Not itemLine.ClassRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", itemLine.ClassRef_FullName))
                                    sqlFieldList = sqlFieldList & ",ClassRef_FullName"
                                    sqlValueList = sqlValueList & ",:ClassRef_FullName"
                                End If
                                If Not itemLine.SalesTaxCodeRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", itemLine.SalesTaxCodeRef_ListID))
                                    sqlFieldList = sqlFieldList & ",SalesTaxCodeRef_ListID"
                                    sqlValueList = sqlValueList & ",:SalesTaxCodeRef_ListID"
                                End If
                                If Not itemLine.SalesTaxCodeRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", itemLine.SalesTaxCodeRef_FullName))
                                    sqlFieldList = sqlFieldList & ",SalesTaxCodeRef_FullName"
                                    sqlValueList = sqlValueList & ",:SalesTaxCodeRef_FullName"
                                End If
                                If Not itemLine.BillableStatus = "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus", itemLine.BillableStatus))
                                    sqlFieldList = sqlFieldList & ",BillableStatus"
                                    sqlValueList = sqlValueList & ",:BillableStatus"
                                End If
                                ' Linked transaction IDs are bound as text when present.
                                If Not itemLine.LinkedTxnID = "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnID", itemLine.LinkedTxnID))
                                    sqlFieldList = sqlFieldList & ",LinkedTxnID"
                                    sqlValueList = sqlValueList & ",:LinkedTxnID"
                                End If
                                If Not itemLine.LinkedTxnLineID = "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnLineID", itemLine.LinkedTxnLineID))
                                    sqlFieldList = sqlFieldList & ",LinkedTxnLineID"
                                    sqlValueList = sqlValueList & ",:LinkedTxnLineID"
                                End If
                                ' The fifteen custom fields are added in numeric order, each only
                                ' when non-empty.
                                If Not itemLine.CustomField1 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", itemLine.CustomField1))
                                    sqlFieldList = sqlFieldList & ",CustomField1"
                                    sqlValueList = sqlValueList & ",:CustomField1"
                                End If
                                If Not itemLine.CustomField2 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", itemLine.CustomField2))
                                    sqlFieldList = sqlFieldList & ",CustomField2"
                                    sqlValueList = sqlValueList & ",:CustomField2"
                                End If
                                If Not itemLine.CustomField3 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", itemLine.CustomField3))
                                    sqlFieldList = sqlFieldList & ",CustomField3"
                                    sqlValueList = sqlValueList & ",:CustomField3"
                                End If
                                If Not itemLine.CustomField4 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", itemLine.CustomField4))
                                    sqlFieldList = sqlFieldList & ",CustomField4"
                                    sqlValueList = sqlValueList & ",:CustomField4"
                                End If
                                If Not itemLine.CustomField5 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", itemLine.CustomField5))
                                    sqlFieldList = sqlFieldList & ",CustomField5"
                                    sqlValueList = sqlValueList & ",:CustomField5"
                                End If
                                If Not itemLine.CustomField6 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", itemLine.CustomField6))
                                    sqlFieldList = sqlFieldList & ",CustomField6"
                                    sqlValueList = sqlValueList & ",:CustomField6"
                                End If
                                If Not itemLine.CustomField7 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", itemLine.CustomField7))
                                    sqlFieldList = sqlFieldList & ",CustomField7"
                                    sqlValueList = sqlValueList & ",:CustomField7"
                                End If
                                If Not itemLine.CustomField8 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", itemLine.CustomField8))
                                    sqlFieldList = sqlFieldList & ",CustomField8"
                                    sqlValueList = sqlValueList & ",:CustomField8"
                                End If
                                If Not itemLine.CustomField9 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", itemLine.CustomField9))
                                    sqlFieldList = sqlFieldList & ",CustomField9"
                                    sqlValueList = sqlValueList & ",:CustomField9"
                                End If
                                If Not itemLine.CustomField10 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", itemLine.CustomField10))
                                    sqlFieldList = sqlFieldList & ",CustomField10"
                                    sqlValueList = sqlValueList & ",:CustomField10"
                                End If
                                If Not itemLine.CustomField11 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", itemLine.CustomField11))
                                    sqlFieldList = sqlFieldList & ",CustomField11"
                                    sqlValueList = sqlValueList & ",:CustomField11"
                                End If
                                If Not itemLine.CustomField12 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", itemLine.CustomField12))
                                    sqlFieldList = sqlFieldList & ",CustomField12"
                                    sqlValueList = sqlValueList & ",:CustomField12"
                                End If
                                If Not itemLine.CustomField13 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", itemLine.CustomField13))
                                    sqlFieldList = sqlFieldList & ",CustomField13"
                                    sqlValueList = sqlValueList & ",:CustomField13"
                                End If
                                If Not itemLine.CustomField14 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", itemLine.CustomField14))
                                    sqlFieldList = sqlFieldList & ",CustomField14"
                                    sqlValueList = sqlValueList & ",:CustomField14"
                                End If
                                If Not itemLine.CustomField15 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", itemLine.CustomField15))
                                    sqlFieldList = sqlFieldList & ",CustomField15"
                                    sqlValueList = sqlValueList & ",:CustomField15"
                                End If
                                ' PARENT_IDKEY comes from the sub-line object, as in the top-level
                                ' pass.
                                If Not itemLine.PARENT_IDKEY = "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemLine.PARENT_IDKEY))
                                    sqlFieldList = sqlFieldList & ",PARENT_IDKEY"
                                    sqlValueList = sqlValueList & ",:PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is read from the sub-line itself. This method
                                ' does not fill it in from the group line's TxnLineID.
                                If Not itemLine.GroupPARENT_IDKEY = "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", itemLine.GroupPARENT_IDKEY))
                                    sqlFieldList = sqlFieldList & ",GroupPARENT_IDKEY"
                                    sqlValueList = sqlValueList & ",:GroupPARENT_IDKEY"
                                End If
                                ' SeqNum uses the same CStr test and raw-value binding as
                                ' elsewhere.
                                If Not CStr(itemLine.SeqNum) = "" Then
                                    .Parameters.Add(New OracleParameter("SeqNum", itemLine.SeqNum))
                                    sqlFieldList = sqlFieldList & ",SeqNum"
                                    sqlValueList = sqlValueList & ",:SeqNum"
                                End If
                                ' For example, a sub-line with TxnLineID and GroupPARENT_IDKEY set
                                ' yields "INSERT INTO itemlineret ( TxnLineID,GroupPARENT_IDKEY )
                                ' VALUES ( :TxnLineID,:GroupPARENT_IDKEY )".
                                commandText_Renamed = commandText_Renamed & sqlFieldList & " ) VALUES ( " & sqlValueList & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = commandText_Renamed
                            End With
                            ' A sub-line's INSERT is not counted in gRowsAdded or reported
                            ' through RecordEvent. Only the group line appears in this pass's
                            ' progress.
                            commandOracle.ExecuteNonQuery()
                            ' The sub-line's command is disposed only after a successful INSERT.
                            ' On failure, the Catch below disposes it.
                            commandOracle.Dispose()

                        Next itemLine


                    Catch ex As Exception
                        ' This disposes whichever command failed, either the group line's or a
                        ' sub-line's, since its success-path Dispose did not run.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The log names the group line's TxnLineID even when a sub-line
                        ' failed. In that case commandText_Renamed holds the sub-line's
                        ' INSERT, not the group line's.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & itemGroupLine.TxnLineID & ". " & commandText_Renamed & " " & ex.Message, gMyName, False)
                        ' NewError gets the group line's TxnLineID, like the other passes and
                        ' the log entry above.
                        NewError("ItemGroupLine", "Populating Oracle  db", ex.Message, itemGroupLine.TxnLineID, Nothing)
                    End Try

                Next itemGroupLine
            Else
                ' Charges with no group lines still get their stored itemgrouplineret rows under
                ' their TxnID deleted. Their itemlineret sub-lines are not touched here, because
                ' those are deleted per group line TxnLineID only inside the loop above.
                DeleteChildRecordFromDB("itemgrouplineret", oCreditCardCharge.TxnID)
            End If
        Next oCreditCardCharge

    End Sub

End Class
