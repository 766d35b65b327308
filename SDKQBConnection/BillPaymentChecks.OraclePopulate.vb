' Copies a list of bill payment checks into an Oracle database in two passes over the same list.
' The first pass writes each check to billpaymentcheck. It builds a parameterized UPDATE or INSERT
' that names only the fields holding text. The second pass runs only when sub-table population is
' on, and replaces the child appliedtotxnret rows of each check. Both passes share one command
' field, the already open connection and the global progress, cancel and row counters of the
' class, and raise status and record events as they go. Every parent row is attempted before any
' child row, and for each check with children the delete of its old children comes before their
' inserts.
Partial Public Class BillPaymentChecks

#Region "Database Operations"
    ''' <summary>
    ''' Writes each check to billpaymentcheck, updating the row with the same TxnID or inserting a
    ''' new one. A second pass then rewrites the appliedtotxnret rows of every check, only deleting
    ''' them for a check that has none. A failure on one record is logged and the loop moves on to
    ''' the next. A cancel ends the whole method at once.
    ''' </summary>
    Private Sub OraclePopulate(_billPaymentCheckList As List(Of BillPaymentCheck))

        ' Declared outside the loop so the Catch blocks can write it to the log. There it shows
        ' the last text assigned, which belongs to the current record only once that record's
        ' statement has been built.
        Dim sqlcmd As String = ""
        Dim sqlcmd1 As String = ""
        ' These two strings grow side by side in the INSERT branches, one column name and one
        ' matching placeholder per non-empty field. They are cleared before each insert so no
        ' names carry over from the previous row.
        Dim SQLcolumns As String = ""
        Dim SQLValues As String = ""
        ' Typed Object because it takes the raw result of ExecuteScalar. The later comparison with
        ' 0 is therefore resolved at run time rather than against a fixed numeric type.
        Dim RecordCount As Object = 0

        ' Each pass handles one check on its own. Any exception inside the Try is caught below and
        ' logged with that check's TxnID, and the loop goes on to the next check.
        For Each BillPaymentCheck In _billPaymentCheckList

            Try
                ' Raised once per check with the same text, so a listener gets one status message
                ' for every record attempted.
                RaiseEvent StatusEvent("Sending to database: BillPaymentCheck")
                ' The shared counter is raised before the cancel test. Example: if the cancel
                ' comes while the fifth check is next, RecordEvent has already reported 5, though
                ' only four checks were processed.
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    ' Returning here skips the second pass completely, so no appliedtotxnret row
                    ' is deleted or written, even for checks already saved in this pass. The
                    ' Finally block still runs on this exit.
                    Exit Sub
                End If

                ' The existence lookup runs only when user data fields are supported, nothing is
                ' being appended or a refresh is writing. Its result chooses between UPDATE and
                ' INSERT.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' check if record already exist
                    sqlcmd1 = "SELECT COUNT(*) FROM billpaymentcheck WHERE TxnID = :TxnID"
                    ' The command uses the shared oConnOracle, which has to be open already. This
                    ' method never opens or closes it.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlcmd1, oConnOracle)
                    ' If(TxnID, "") replaces a Nothing TxnID with an empty string so the parameter
                    ' always receives a string value. The UPDATE's WHERE parameter uses the same
                    ' guard.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(BillPaymentCheck.TxnID, "")))
                    ' COUNT(*) always returns exactly one row. RecordCount becomes 0 for an
                    ' unknown TxnID, and 1 or more when rows exist. Any count above zero leads to
                    ' the UPDATE, which then rewrites every row carrying that TxnID.
                    RecordCount = commandOracle.ExecuteScalar
                    ' Disposed at once because commandOracle is reassigned to a new command for
                    ' the write that follows.
                    commandOracle.Dispose()
                End If

                ' Zero, or a lookup that did not run while RecordCount still holds 0, sends the
                ' record to the INSERT branch instead.
                If RecordCount > 0 Then         ' update record
                    ' The SET list starts with no column, and every field after TimeCreated is
                    ' added with a leading comma. The Replace further down removes the comma left
                    ' behind when TimeCreated is empty.
                    sqlcmd = "UPDATE billpaymentcheck Set "
                    ' A fresh command is made for each statement, so parameters from the lookup or
                    ' from the previous record cannot carry into this one. The Clear on a new
                    ' command is only a guard.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' In VB a Nothing string compares equal to "". A field that is Nothing or
                        ' empty is therefore left out of the SET list, and its column keeps the
                        ' value already stored rather than being cleared.
                        If BillPaymentCheck.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and
                            ' Convert.ToDecimal with the invariant culture. Text they cannot parse
                            ' throws, which skips this record and goes straight to the Catch, with
                            ' no database call made.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(BillPaymentCheck.TimeCreated)))
                            ' TimeCreated is the only assignment without a leading comma because
                            ' it is the first one that can appear in the list.
                            sqlcmd += "TimeCreated=:TimeCreated"
                        End If
                        If BillPaymentCheck.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(BillPaymentCheck.TimeModified)))
                            sqlcmd += ",TimeModified=:TimeModified"
                        End If
                        If BillPaymentCheck.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", BillPaymentCheck.EditSequence))
                            sqlcmd += ",EditSequence=:EditSequence"
                        End If
                        If BillPaymentCheck.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", BillPaymentCheck.TxnNumber))
                            sqlcmd += ",TxnNumber=:TxnNumber"
                        End If
                        If BillPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_ListID", BillPaymentCheck.PayeeEntityRef_ListID))
                            sqlcmd += ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                        End If
                        If BillPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_FullName", BillPaymentCheck.PayeeEntityRef_FullName))
                            sqlcmd += ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                        End If
                        If BillPaymentCheck.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_ListID", BillPaymentCheck.APAccountRef_ListID))
                            sqlcmd += ",APAccountRef_ListID=:APAccountRef_ListID"
                        End If
                        If BillPaymentCheck.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_FullName", BillPaymentCheck.APAccountRef_FullName))
                            sqlcmd += ",APAccountRef_FullName=:APAccountRef_FullName"
                        End If
                        ' TxnDate goes through the same date conversion as the two time stamps, so
                        ' all three date columns receive DateTime values rather than text.
                        If BillPaymentCheck.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(BillPaymentCheck.TxnDate)))
                            sqlcmd += ",TxnDate=:TxnDate"
                        End If
                        If BillPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankAccountRef_ListID", BillPaymentCheck.BankAccountRef_ListID))
                            sqlcmd += ",BankAccountRef_ListID=:BankAccountRef_ListID"
                        End If
                        If BillPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankAccountRef_FullName", BillPaymentCheck.BankAccountRef_FullName))
                            sqlcmd += ",BankAccountRef_FullName=:BankAccountRef_FullName"
                        End If
                        ' Amounts are parsed with the invariant culture. For example, "1234.50"
                        ' gives 1234.5 whatever the culture of the machine running the sync.
                        If BillPaymentCheck.Amount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(BillPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture)))
                            sqlcmd += ",Amount=:Amount"
                        End If
                        If BillPaymentCheck.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", BillPaymentCheck.CurrencyRef_ListID))
                            sqlcmd += ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If BillPaymentCheck.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", BillPaymentCheck.CurrencyRef_FullName))
                            sqlcmd += ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        ' ExchangeRate and AmountInHomeCurrency follow the same invariant decimal
                        ' parsing as Amount, so all three money-related columns are sent as
                        ' Decimal values.
                        If BillPaymentCheck.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(BillPaymentCheck.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            sqlcmd += ",ExchangeRate=:ExchangeRate"
                        End If
                        If BillPaymentCheck.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(BillPaymentCheck.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            sqlcmd += ",AmountInHomeCurrency=:AmountInHomeCurrency"
                        End If
                        If BillPaymentCheck.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", BillPaymentCheck.RefNumber))
                            sqlcmd += ",RefNumber=:RefNumber"
                        End If
                        If BillPaymentCheck.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", BillPaymentCheck.Memo))
                            sqlcmd += ",Memo=:Memo"
                        End If
                        ' The address lines, city, state, postal code, country and note are passed
                        ' as the strings received, with no conversion or trimming.
                        If BillPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr1", BillPaymentCheck.Address_Addr1))
                            sqlcmd += ",Address_Addr1=:Address_Addr1"
                        End If
                        If BillPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr2", BillPaymentCheck.Address_Addr2))
                            sqlcmd += ",Address_Addr2=:Address_Addr2"
                        End If
                        If BillPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr3", BillPaymentCheck.Address_Addr3))
                            sqlcmd += ",Address_Addr3=:Address_Addr3"
                        End If
                        If BillPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr4", BillPaymentCheck.Address_Addr4))
                            sqlcmd += ",Address_Addr4=:Address_Addr4"
                        End If
                        If BillPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr5", BillPaymentCheck.Address_Addr5))
                            sqlcmd += ",Address_Addr5=:Address_Addr5"
                        End If
                        If BillPaymentCheck.Address_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_City", BillPaymentCheck.Address_City))
                            sqlcmd += ",Address_City=:Address_City"
                        End If
                        If BillPaymentCheck.Address_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_State", BillPaymentCheck.Address_State))
                            sqlcmd += ",Address_State=:Address_State"
                        End If
                        If BillPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_PostalCode", BillPaymentCheck.Address_PostalCode))
                            sqlcmd += ",Address_PostalCode=:Address_PostalCode"
                        End If
                        If BillPaymentCheck.Address_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Country", BillPaymentCheck.Address_Country))
                            sqlcmd += ",Address_Country=:Address_Country"
                        End If
                        If BillPaymentCheck.Address_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Note", BillPaymentCheck.Address_Note))
                            sqlcmd += ",Address_Note=:Address_Note"
                        End If
                        ' IsToBePrinted is sent as text exactly as received, with no conversion to
                        ' a Boolean or number, unlike the date and amount fields above.
                        If BillPaymentCheck.IsToBePrinted <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBePrinted", BillPaymentCheck.IsToBePrinted))
                            sqlcmd += ",IsToBePrinted=:IsToBePrinted"
                        End If
                        If BillPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", BillPaymentCheck.ExternalGUID))
                            sqlcmd += ",ExternalGUID=:ExternalGUID"
                        End If
                        ' LSData is assigned on every update and comes after all the optional
                        ' fields. The SET list therefore always has at least one assignment, so a
                        ' check with every optional field empty still gives a well-formed UPDATE.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        sqlcmd += ",LSData=:LSData"
                        ' Example: with TimeCreated empty and only TxnNumber filled, "UPDATE
                        ' billpaymentcheck Set ,TxnNumber=:TxnNumber,LSData=:LSData" becomes
                        ' "UPDATE billpaymentcheck Set TxnNumber=:TxnNumber,LSData=:LSData". Only
                        ' the text right after Set can match.
                        sqlcmd = sqlcmd.Replace("Set ,", "Set ")

                        ' UserData is added after the Replace but still carries a leading comma.
                        ' That works because the LSData assignment always comes before it.
                        If BillPaymentCheck.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", BillPaymentCheck.UserData))
                            sqlcmd += ",UserData=:UserData"
                        End If

                        ' The TxnID parameter is added last, after all the SET parameters, so its
                        ' position matches its placeholder at the end of the text. ODP.NET binds
                        ' by position unless BindByName is set, so parameters must be added in the
                        ' order their placeholders appear.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(BillPaymentCheck.TxnID, "")))
                        sqlcmd += " WHERE TxnID=:TxnID"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlcmd
                    End With

                    ' The affected-row count that ExecuteNonQuery returns is not read. The counter
                    ' below counts statements run, not rows changed.
                    commandOracle.ExecuteNonQuery()
                    ' This line is reached only when the statement did not throw, so a failed
                    ' update leaves gRowsUpdated unchanged.
                    gRowsUpdated = gRowsUpdated + 1

                Else            'record does not exist, insert new record
                    ' Both lists are reset here because they are reused for every insert,
                    ' including the child inserts in the second pass.
                    SQLcolumns = ""
                    SQLValues = ""
                    sqlcmd = "INSERT INTO billpaymentcheck ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                    With commandOracle
                        .Parameters.Clear()
                        ' TxnID is the first possible column, so it has no leading comma. Each
                        ' later field adds ",Name" to the columns and ",:Name" to the values
                        ' together, which keeps the two lists the same length and in the same
                        ' order as the parameters.
                        If BillPaymentCheck.TxnID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", BillPaymentCheck.TxnID))
                            SQLcolumns += "TxnID"
                            SQLValues += ":TxnID"
                        End If
                        If BillPaymentCheck.TimeCreated <> "" Then
                            ' Insert date fields use the same DateTime conversion as the update,
                            ' so an unparsable date fails this record before any statement is
                            ' sent.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(BillPaymentCheck.TimeCreated)))
                            SQLcolumns += ",TimeCreated"
                            SQLValues += ",:TimeCreated"
                        End If
                        If BillPaymentCheck.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(BillPaymentCheck.TimeModified)))
                            SQLcolumns += ",TimeModified"
                            SQLValues += ",:TimeModified"
                        End If
                        If BillPaymentCheck.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", BillPaymentCheck.EditSequence))
                            SQLcolumns += ",EditSequence"
                            SQLValues += ",:EditSequence"
                        End If
                        If BillPaymentCheck.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", BillPaymentCheck.TxnNumber))
                            SQLcolumns += ",TxnNumber"
                            SQLValues += ",:TxnNumber"
                        End If
                        If BillPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_ListID", BillPaymentCheck.PayeeEntityRef_ListID))
                            SQLcolumns += ",PayeeEntityRef_ListID"
                            SQLValues += ",:PayeeEntityRef_ListID"
                        End If
                        If BillPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_FullName", BillPaymentCheck.PayeeEntityRef_FullName))
                            SQLcolumns += ",PayeeEntityRef_FullName"
                            SQLValues += ",:PayeeEntityRef_FullName"
                        End If
                        If BillPaymentCheck.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_ListID", BillPaymentCheck.APAccountRef_ListID))
                            SQLcolumns += ",APAccountRef_ListID"
                            SQLValues += ",:APAccountRef_ListID"
                        End If
                        If BillPaymentCheck.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_FullName", BillPaymentCheck.APAccountRef_FullName))
                            SQLcolumns += ",APAccountRef_FullName"
                            SQLValues += ",:APAccountRef_FullName"
                        End If
                        If BillPaymentCheck.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(BillPaymentCheck.TxnDate)))
                            SQLcolumns += ",TxnDate"
                            SQLValues += ",:TxnDate"
                        End If
                        If BillPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankAccountRef_ListID", BillPaymentCheck.BankAccountRef_ListID))
                            SQLcolumns += ",BankAccountRef_ListID"
                            SQLValues += ",:BankAccountRef_ListID"
                        End If
                        If BillPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankAccountRef_FullName", BillPaymentCheck.BankAccountRef_FullName))
                            SQLcolumns += ",BankAccountRef_FullName"
                            SQLValues += ",:BankAccountRef_FullName"
                        End If
                        If BillPaymentCheck.Amount <> "" Then
                            ' Same invariant decimal parsing as in the update branch, so the two
                            ' paths store the same value for the same input text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(BillPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture)))
                            SQLcolumns += ",Amount"
                            SQLValues += ",:Amount"
                        End If
                        If BillPaymentCheck.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", BillPaymentCheck.CurrencyRef_ListID))
                            SQLcolumns += ",CurrencyRef_ListID"
                            SQLValues += ",:CurrencyRef_ListID"
                        End If
                        If BillPaymentCheck.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", BillPaymentCheck.CurrencyRef_FullName))
                            SQLcolumns += ",CurrencyRef_FullName"
                            SQLValues += ",:CurrencyRef_FullName"
                        End If
                        If BillPaymentCheck.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(BillPaymentCheck.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            SQLcolumns += ",ExchangeRate"
                            SQLValues += ",:ExchangeRate"
                        End If
                        If BillPaymentCheck.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(BillPaymentCheck.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            SQLcolumns += ",AmountInHomeCurrency"
                            SQLValues += ",:AmountInHomeCurrency"
                        End If
                        If BillPaymentCheck.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", BillPaymentCheck.RefNumber))
                            SQLcolumns += ",RefNumber"
                            SQLValues += ",:RefNumber"
                        End If
                        If BillPaymentCheck.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", BillPaymentCheck.Memo))
                            SQLcolumns += ",Memo"
                            SQLValues += ",:Memo"
                        End If
                        If BillPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr1", BillPaymentCheck.Address_Addr1))
                            SQLcolumns += ",Address_Addr1"
                            SQLValues += ",:Address_Addr1"
                        End If
                        If BillPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr2", BillPaymentCheck.Address_Addr2))
                            SQLcolumns += ",Address_Addr2"
                            SQLValues += ",:Address_Addr2"
                        End If
                        If BillPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr3", BillPaymentCheck.Address_Addr3))
                            SQLcolumns += ",Address_Addr3"
                            SQLValues += ",:Address_Addr3"
                        End If
                        If BillPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr4", BillPaymentCheck.Address_Addr4))
                            SQLcolumns += ",Address_Addr4"
                            SQLValues += ",:Address_Addr4"
                        End If
                        If BillPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr5", BillPaymentCheck.Address_Addr5))
                            SQLcolumns += ",Address_Addr5"
                            SQLValues += ",:Address_Addr5"
                        End If
                        If BillPaymentCheck.Address_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_City", BillPaymentCheck.Address_City))
                            SQLcolumns += ",Address_City"
                            SQLValues += ",:Address_City"
                        End If
                        If BillPaymentCheck.Address_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_State", BillPaymentCheck.Address_State))
                            SQLcolumns += ",Address_State"
                            SQLValues += ",:Address_State"
                        End If
                        If BillPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_PostalCode", BillPaymentCheck.Address_PostalCode))
                            SQLcolumns += ",Address_PostalCode"
                            SQLValues += ",:Address_PostalCode"
                        End If
                        If BillPaymentCheck.Address_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Country", BillPaymentCheck.Address_Country))
                            SQLcolumns += ",Address_Country"
                            SQLValues += ",:Address_Country"
                        End If
                        If BillPaymentCheck.Address_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Note", BillPaymentCheck.Address_Note))
                            SQLcolumns += ",Address_Note"
                            SQLValues += ",:Address_Note"
                        End If
                        If BillPaymentCheck.IsToBePrinted <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBePrinted", BillPaymentCheck.IsToBePrinted))
                            SQLcolumns += ",IsToBePrinted"
                            SQLValues += ",:IsToBePrinted"
                        End If
                        If BillPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", BillPaymentCheck.ExternalGUID))
                            SQLcolumns += ",ExternalGUID"
                            SQLValues += ",:ExternalGUID"
                        End If
                        ' The INSERT names no LSData column. A newly inserted row therefore gets
                        ' whatever default the table gives that column, while an updated row has
                        ' LSData set explicitly.
                        If BillPaymentCheck.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", BillPaymentCheck.UserData))
                            SQLcolumns += ",UserData"
                            SQLValues += ",:UserData"
                        End If

                        ' Example: with TxnID, TxnDate and Amount filled, the text is "INSERT INTO
                        ' billpaymentcheck ( TxnID,TxnDate,Amount ) VALUES (
                        ' :TxnID,:TxnDate,:Amount )". Its parameters were added in that same
                        ' order.
                        sqlcmd += SQLcolumns & " ) VALUES ( " & SQLValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlcmd
                    End With

                    commandOracle.ExecuteNonQuery()
                    ' Counted only after a successful insert, so gRowsAdded and gRowsUpdated
                    ' together count the checks written in the first pass.
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The log line joins the TxnID, the statement text and the exception message. VB's
                ' & treats a Nothing TxnID as empty text, so the entry is still written.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & BillPaymentCheck.TxnID & ". " & sqlcmd & " " & ex.Message, gMyName, False)
                ' The error is also reported through NewError under the class's TableNameQB. The
                ' child handler below passes the literal "AppliedToTxnRet" instead.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, BillPaymentCheck.TxnID, Nothing)
            Finally
                ' This disposes whichever command was assigned last: the write command normally,
                ' or the lookup command when the lookup itself threw.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
            End Try

        Next

        ' Counts the child rows of the current check only and is reset for each check. RecordEvent
        ' therefore reports progress within one check's list, not across the whole run.
        Dim intTotalNum As Long
        ' This pass visits every check in the list, including one whose parent write failed in the
        ' first pass. Its child rows are still deleted and rewritten.
        For Each BillPaymentCheck In _billPaymentCheckList

            ' When sub-table population is off, the second pass does nothing, and existing
            ' appliedtotxnret rows are left as they are.
            If gSupportSubTablesPopulate = True Then

                ' A check with an empty applied list gets only the delete in the Else branch, so
                ' any appliedtotxnret rows already stored for it are removed.
                If BillPaymentCheck.appliedToTxnRetList.Count > 0 Then
                    ' Cancel is tested once per check that has children, before its delete. A
                    ' cancel set while a check's children are being inserted takes effect at the
                    ' next check with children.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Deleting by the parent's TxnID before inserting means a rerun replaces that
                    ' check's children instead of adding duplicates. This call sits outside any
                    ' Try, so an exception from it is not caught here and ends the method.
                    DeleteChildRecordFromDB("appliedtotxnret", BillPaymentCheck.TxnID)
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                    intTotalNum = 0

                    ' Each child row has its own Try. A failed child is logged and the loop moves
                    ' to the next child, but the delete above has already run, so that row stays
                    ' absent until a later run writes it.
                    For Each appliedToTxnRet In BillPaymentCheck.appliedToTxnRetList
                        Try
                            intTotalNum = intTotalNum + 1
                            ' The total passed is the count of the current check's list. Example:
                            ' a check with three applied rows reports 1 of 3, 2 of 3 and then 3 of
                            ' 3.
                            RaiseEvent RecordEvent(intTotalNum, BillPaymentCheck.appliedToTxnRetList.Count)
                            SQLcolumns = ""
                            SQLValues = ""
                            ' Uses the same column and placeholder scheme as the parent INSERT,
                            ' with only the non-empty fields named.
                            sqlcmd = "INSERT INTO appliedtotxnret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                            With commandOracle
                                .Parameters.Clear()
                                If appliedToTxnRet.TxnID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", appliedToTxnRet.TxnID))
                                    SQLcolumns += "TxnID"
                                    SQLValues += ":TxnID"
                                End If
                                If appliedToTxnRet.TxnType <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", appliedToTxnRet.TxnType))
                                    SQLcolumns += ",TxnType"
                                    SQLValues += ",:TxnType"
                                End If
                                If appliedToTxnRet.TxnDate <> "" Then
                                    ' The date and decimal fields here go through the same
                                    ' conversions as the parent. A parse failure
                                    ' lands in the Catch below for this row only.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(appliedToTxnRet.TxnDate)))
                                    SQLcolumns += ",TxnDate"
                                    SQLValues += ",:TxnDate"
                                End If
                                If appliedToTxnRet.RefNumber <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", appliedToTxnRet.RefNumber))
                                    SQLcolumns += ",RefNumber"
                                    SQLValues += ",:RefNumber"
                                End If
                                ' BalanceRemaining and the other amount fields below are parsed
                                ' with the invariant culture, just like the parent's Amount.
                                If appliedToTxnRet.BalanceRemaining <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BalanceRemaining", Convert.ToDecimal(appliedToTxnRet.BalanceRemaining, Globalization.CultureInfo.InvariantCulture)))
                                    SQLcolumns += ",BalanceRemaining"
                                    SQLValues += ",:BalanceRemaining"
                                End If
                                If appliedToTxnRet.CreditRemaining <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditRemaining", Convert.ToDecimal(appliedToTxnRet.CreditRemaining, Globalization.CultureInfo.InvariantCulture)))
                                    SQLcolumns += ",CreditRemaining"
                                    SQLValues += ",:CreditRemaining"
                                End If
                                If appliedToTxnRet.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(appliedToTxnRet.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                    SQLcolumns += ",CreditRemainingInHomeCurrency"
                                    SQLValues += ",:CreditRemainingInHomeCurrency"
                                End If
                                If appliedToTxnRet.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefundAmountInHomeCurrency", Convert.ToDecimal(appliedToTxnRet.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                    SQLcolumns += ",RefundAmountInHomeCurrency"
                                    SQLValues += ",:RefundAmountInHomeCurrency"
                                End If
                                If appliedToTxnRet.Amount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(appliedToTxnRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    SQLcolumns += ",Amount"
                                    SQLValues += ",:Amount"
                                End If
                                If appliedToTxnRet.DiscountAmount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAmount", Convert.ToDecimal(appliedToTxnRet.DiscountAmount, Globalization.CultureInfo.InvariantCulture)))
                                    SQLcolumns += ",DiscountAmount"
                                    SQLValues += ",:DiscountAmount"
                                End If
                                ' The discount account and class references are passed as text
                                ' exactly as received.
                                If appliedToTxnRet.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAccountRef_ListID", appliedToTxnRet.DiscountAccountRef_ListID))
                                    SQLcolumns += ",DiscountAccountRef_ListID"
                                    SQLValues += ",:DiscountAccountRef_ListID"
                                End If
                                If appliedToTxnRet.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAccountRef_FullName", appliedToTxnRet.DiscountAccountRef_FullName))
                                    SQLcolumns += ",DiscountAccountRef_FullName"
                                    SQLValues += ",:DiscountAccountRef_FullName"
                                End If
                                If appliedToTxnRet.DiscountClassRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountClassRef_ListID", appliedToTxnRet.DiscountClassRef_ListID))
                                    SQLcolumns += ",DiscountClassRef_ListID"
                                    SQLValues += ",:DiscountClassRef_ListID"
                                End If
                                If appliedToTxnRet.DiscountClassRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountClassRef_FullName", appliedToTxnRet.DiscountClassRef_FullName))
                                    SQLcolumns += ",DiscountClassRef_FullName"
                                    SQLValues += ",:DiscountClassRef_FullName"
                                End If
                                ' PARENT_IDKEY is copied from the child object as it stands. This
                                ' method does not fill it from the parent's TxnID.
                                If appliedToTxnRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", appliedToTxnRet.PARENT_IDKEY))
                                    SQLcolumns += ",PARENT_IDKEY"
                                    SQLValues += ",:PARENT_IDKEY"
                                End If
                                ' CStr turns SeqNum into text only for the test. For a numeric
                                ' SeqNum that text is never empty, so the column is always
                                ' written. The parameter itself receives the unconverted value.
                                If CStr(appliedToTxnRet.SeqNum) <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", appliedToTxnRet.SeqNum))
                                    SQLcolumns += ",SeqNum"
                                    SQLValues += ",:SeqNum"
                                End If
                                ' Builds the final INSERT from the two lists, so the column count
                                ' and the placeholder count always match.
                                sqlcmd += SQLcolumns & " ) VALUES ( " & SQLValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sqlcmd

                            End With

                            commandOracle.ExecuteNonQuery()
                        Catch ex As Exception
                            ' The log line uses the child row's own TxnID, not the parent check's.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & appliedToTxnRet.TxnID & ". " & sqlcmd & " " & ex.Message, gMyName, False)
                            NewError("AppliedToTxnRet", "Populating Oracle  db", ex.Message, appliedToTxnRet.TxnID, Nothing)
                        Finally
                            ' Disposes the child command whether or not the insert succeeded, so
                            ' each child row leaves no open command behind.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        End Try

                    Next
                Else
                    ' This branch makes no cancel test and raises no status event before the
                    ' delete, and like the delete above it is not inside a Try.
                    DeleteChildRecordFromDB("appliedtotxnret", BillPaymentCheck.TxnID)
                End If

            End If

        Next

    End Sub 'OraclePopulate

#End Region

End Class 'BillPaymentChecks
