Partial Public Class ReceivePayments

#Region "Access populate"
    ''' <summary>
    ''' Writes each payment to the receivepayment table, updating the row when its TxnID is already
    ''' stored and inserting it otherwise. When gSupportSubTablesPopulate is True, a second pass
    ''' rewrites each payment's appliedtotxnret rows and, for every applied-to entry, its
    ''' linkedtxnret rows. Errors are logged per item and never stop the loops; only gCancel ends
    ''' the method early.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _receivePaymentList As List(Of ReceivePayment))
        ' Holds only the existence-count query. It is rebuilt with the same text for every payment
        ' and is not read after that query runs.
        Dim tSQL1 As String = ""
        ' Holds the statement currently being built or run. Both catch blocks read it, so whatever
        ' it held when an exception occurred is what goes into the error log.
        Dim tSQL As String = ""
        ' Holds the placeholder list for INSERT statements. Each insert is built by appending to
        ' it, so it is cleared before every new row.
        Dim tSQLvalues As String = ""
        ' Holds the column list, which matches tSQLvalues entry for entry. The two are cleared
        ' together and joined only after every field check has run.
        Dim tSQLFields As String = ""
        ' record lives outside the loop. When the existence check below is skipped, it keeps the
        ' count left by the previous payment. If no count has run yet, it stays 0 and the payment
        ' takes the insert path.
        Dim record As Object = 0

        ' Each payment has its own Try. A bad conversion or a failed statement therefore abandons
        ' only that payment.
        For Each oReceivePayment In _receivePaymentList
            ' The Try covers the cancel check, the progress events, the count query and the write.
            ' An exception in any of them lands in the catch at the bottom of this loop.
            Try
                ' Cancellation is checked once per payment, before any work on it. Payments
                ' already written stay written. Exit Sub leaves the whole method, so the sub-table
                ' pass below is skipped as well.
                If gCancel Then
                    ' Raised before leaving so listeners learn the run stopped. No further
                    ' StatusEvent or RecordEvent follows for this list.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Incremented before the write, so the progress figure counts attempts, including
                ' payments whose write then fails.
                gRecordSent += 1
                ' Cleared so that a failure in the count query logs an empty statement rather than
                ' the previous payment's SQL.
                tSQL = ""
                ' Raised for every payment, whichever path it then takes, before the database is
                ' touched.
                RaiseEvent StatusEvent("Sending to database: ReceivePayment")
                ' gtotalRecord is only read in this method. With gRecordSent at 4 and gtotalRecord
                ' at 10 before this payment, listeners receive 5 and 10.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs only when gSupportUserDataField is True, gAppendData
                ' is empty or a refresh is writing. Otherwise no count query is made for this payment.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    'check to see if the record is there
                    tSQL1 = "SELECT COUNT(*) FROM receivepayment WHERE TxnID = @TxnID"
                    ' The command is the shared commandAccess field, replaced for each statement.
                    ' oConnAccess must already be open, because this method never opens or closes
                    ' it.
                    commandAccess = New Data.OleDb.OleDbCommand(tSQL1, oConnAccess)
                    ' A Nothing TxnID is sent as an empty string, so the count matches rows with
                    ' an empty TxnID instead of binding a null.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(oReceivePayment.TxnID, ""))
                    ' COUNT(*) comes back boxed in an Object. The comparison that follows relies
                    ' on late binding to treat it as a number, which only compiles with Option
                    ' Strict Off.
                    record = commandAccess.ExecuteScalar()
                    ' Disposed as soon as the count is read. The shared field is then reassigned
                    ' for the write, so each command covers a single statement.
                    commandAccess.Dispose()
                End If

                ' Any positive count updates the stored row and zero inserts a new one. If the
                ' table holds the same TxnID more than once, the update path is still taken and
                ' every matching row is rewritten.
                If record > 0 Then

                    ' The OLE DB provider binds parameters by position, not by name. Each
                    ' AddWithValue below must therefore come in the same order as its placeholder
                    ' is appended to the text. Example: with only TimeCreated, TxnNumber "42" and
                    ' TxnID set, the text becomes "UPDATE receivepayment Set TimeCreated
                    ' =@TimeCreated,TxnNumber=@TxnNumber,LSData=@LSData WHERE TxnID=@TxnID". The
                    ' four parameters are added in exactly that order, with 42 bound as an
                    ' integer.
                    tSQL = "UPDATE receivepayment Set "
                    ' Created without text or connection; both are set only after every column has
                    ' been decided.
                    commandAccess = New Data.OleDb.OleDbCommand()
                    ' Every AddWithValue and every text fragment goes through this same command.
                    ' That keeps parameter k paired with placeholder k.
                    With commandAccess
                        .Parameters.Clear()
                        ' A field that is empty is left out of the SET list, so an update never
                        ' clears a column and the stored value is kept. Nothing and "" are treated
                        ' alike here, because VB string comparison treats Nothing as an empty
                        ' string.
                        If oReceivePayment.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws, and the catch below then skips this whole payment.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oReceivePayment.TimeCreated))
                            ' TimeCreated is the only SET entry written without a leading comma.
                            ' Every later column supplies its own comma, so TimeCreated has to
                            ' stay the first entry appended.
                            tSQL = tSQL & "TimeCreated =@TimeCreated"
                        End If
                        ' TimeModified is checked separately from TimeCreated. If TimeCreated is
                        ' empty and TimeModified is set, the text reads "UPDATE receivepayment Set
                        ' ,TimeModified=@TimeModified" until the Replace after LSData removes that
                        ' comma.
                        If (oReceivePayment.TimeModified <> "") Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oReceivePayment.TimeModified))
                            tSQL = tSQL & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is bound as text exactly as received, with no conversion.
                        If oReceivePayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oReceivePayment.EditSequence)
                            tSQL = tSQL & ",EditSequence=@EditSequence"
                        End If
                        ' Int32.Parse accepts surrounding spaces and a sign, so " 42 " and "+42"
                        ' both bind 42. "42.0" throws.
                        If oReceivePayment.TxnNumber <> "" Then
                            ' Int32.Parse throws on non-numeric text and on values beyond
                            ' 2,147,483,647. Either case abandons this payment's write in the same
                            ' way.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(oReceivePayment.TxnNumber))
                            tSQL = tSQL & ",TxnNumber=@TxnNumber"
                        End If
                        ' The ListID and FullName of each reference are checked separately. An
                        ' update can therefore change one of them and leave the other column as
                        ' stored.
                        If oReceivePayment.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oReceivePayment.CustomerRef_ListID)
                            tSQL = tSQL & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If oReceivePayment.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oReceivePayment.CustomerRef_FullName)
                            tSQL = tSQL & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If oReceivePayment.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", oReceivePayment.ARAccountRef_ListID)
                            tSQL = tSQL & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If
                        If oReceivePayment.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", oReceivePayment.ARAccountRef_FullName)
                            tSQL = tSQL & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If
                        ' TxnDate is parsed the same way as TimeCreated. If it fails, the payment
                        ' is skipped along with every column already added to this command.
                        If oReceivePayment.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oReceivePayment.TxnDate))
                            tSQL = tSQL & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber stays text, so a value such as "007" keeps its leading zeros,
                        ' unlike TxnNumber.
                        If oReceivePayment.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oReceivePayment.RefNumber)
                            tSQL = tSQL & ",RefNumber=@RefNumber"
                        End If
                        If oReceivePayment.TotalAmount <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so a period is the
                            ' decimal separator on any machine.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oReceivePayment.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            ' Invariant parsing also accepts a comma as the thousands separator,
                            ' so "1,234.50" binds 1234.50.
                            tSQL = tSQL & ",TotalAmount=@TotalAmount"
                        End If
                        If oReceivePayment.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oReceivePayment.CurrencyRef_ListID)
                            tSQL = tSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If oReceivePayment.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oReceivePayment.CurrencyRef_FullName)
                            tSQL = tSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate uses the same invariant decimal conversion as TotalAmount,
                        ' so "0.85" binds 0.85 on any machine.
                        If oReceivePayment.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oReceivePayment.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            tSQL = tSQL & ",ExchangeRate=@ExchangeRate"
                        End If
                        If oReceivePayment.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oReceivePayment.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            tSQL = tSQL & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If oReceivePayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", oReceivePayment.PaymentMethodRef_ListID)
                            tSQL = tSQL & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If
                        If oReceivePayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", oReceivePayment.PaymentMethodRef_FullName)
                            tSQL = tSQL & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If
                        If oReceivePayment.Memo <> "" Then
                            ' Memo is bracketed because it is a reserved word in Access SQL. The
                            ' parameter name differs from the column name, but with positional
                            ' binding only its place in the list matters.
                            .Parameters.AddWithValue("@FooMemo", oReceivePayment.Memo)
                            ' Only the bracketed column name appears in the SQL text. The
                            ' parameter name is never checked against it.
                            tSQL = tSQL & ",[Memo]=@FooMemo"
                        End If
                        If oReceivePayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", oReceivePayment.DepositToAccountRef_ListID)
                            tSQL = tSQL & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If
                        If oReceivePayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", oReceivePayment.DepositToAccountRef_FullName)
                            tSQL = tSQL & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If
                        ' Negative text such as "-10.00" converts to -10.00. No range check is
                        ' made before binding.
                        If oReceivePayment.UnusedPayment <> "" Then
                            .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(oReceivePayment.UnusedPayment, Globalization.CultureInfo.InvariantCulture))
                            tSQL = tSQL & ",UnusedPayment=@UnusedPayment"
                        End If
                        If oReceivePayment.UnusedCredits <> "" Then
                            .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(oReceivePayment.UnusedCredits, Globalization.CultureInfo.InvariantCulture))
                            tSQL = tSQL & ",UnusedCredits=@UnusedCredits"
                        End If
                        ' The card number is bound as the text received. This method does not
                        ' format or mask it.
                        If oReceivePayment.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", oReceivePayment.CCTII_CreditCardNumber)
                            tSQL = tSQL & ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        If oReceivePayment.CCTII_ExpirationMonth <> "" Then
                            ' Expiration month and year are stored as integers, so text such as
                            ' "07" is bound as 7.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(oReceivePayment.CCTII_ExpirationMonth))
                            tSQL = tSQL & ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        If oReceivePayment.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(oReceivePayment.CCTII_ExpirationYear))
                            tSQL = tSQL & ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If oReceivePayment.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", oReceivePayment.CCTII_NameOnCard)
                            tSQL = tSQL & ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If oReceivePayment.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", oReceivePayment.CCTII_CreditCardAddress)
                            tSQL = tSQL & ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If oReceivePayment.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oReceivePayment.CCTII_CreditCardPostalCode)
                            tSQL = tSQL & ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If oReceivePayment.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", oReceivePayment.CCTII_CommercialCardCode)
                            tSQL = tSQL & ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If oReceivePayment.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", oReceivePayment.CCTII_TransactionMode)
                            tSQL = tSQL & ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If oReceivePayment.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oReceivePayment.CCTII_CreditCardTxnType)
                            tSQL = tSQL & ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        ' The result code must be whole-number text. "0" binds 0, while an empty
                        ' string leaves the stored column unchanged rather than writing 0.
                        If oReceivePayment.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(oReceivePayment.CCTRI_ResultCode))
                            tSQL = tSQL & ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If oReceivePayment.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", oReceivePayment.CCTRI_ResultMessage)
                            tSQL = tSQL & ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        ' The transaction ID is kept as text, unlike the result code, so values
                        ' that are not numbers are accepted.
                        If oReceivePayment.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oReceivePayment.CCTRI_CreditCardTransID)
                            tSQL = tSQL & ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If oReceivePayment.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oReceivePayment.CCTRI_MerchantAccountNumber)
                            tSQL = tSQL & ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If oReceivePayment.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oReceivePayment.CCTRI_AuthorizationCode)
                            tSQL = tSQL & ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If oReceivePayment.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", oReceivePayment.CCTRI_AVSStreet)
                            tSQL = tSQL & ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If oReceivePayment.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", oReceivePayment.CCTRI_AVSZip)
                            tSQL = tSQL & ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If oReceivePayment.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oReceivePayment.CCTRI_CardSecurityCodeMatch)
                            tSQL = tSQL & ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        ' ReconBatchID is bound as text. The grouping code just below goes through
                        ' Int32.Parse instead.
                        If oReceivePayment.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", oReceivePayment.CCTRI_ReconBatchID)
                            tSQL = tSQL & ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        ' Uses the same Int32 parsing as the result code. "3" binds 3, while "3.5"
                        ' throws and abandons the payment.
                        If oReceivePayment.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(oReceivePayment.CCTRI_PaymentGroupingCode))
                            tSQL = tSQL & ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If oReceivePayment.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", oReceivePayment.CCTRI_PaymentStatus)
                            tSQL = tSQL & ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        ' Parsed with the current culture, like every other date-time column in
                        ' this method.
                        If oReceivePayment.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oReceivePayment.CCTRI_TxnAuthorizationTime))
                            tSQL = tSQL & ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If oReceivePayment.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' The authorization stamp must fit an Int32; a larger value throws and
                            ' abandons this payment.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(oReceivePayment.CCTRI_TxnAuthorizationStamp))
                            tSQL = tSQL & ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If oReceivePayment.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", oReceivePayment.CCTRI_ClientTransID)
                            tSQL = tSQL & ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        ' ExternalGUID is stored as text and is not parsed as a Guid here, so any
                        ' string is accepted.
                        If oReceivePayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oReceivePayment.ExternalGUID)
                            tSQL = tSQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' Each of the fifteen custom fields is checked on its own. A payment with
                        ' only CustomField3 set adds the single entry
                        ' ",CustomField3=@CustomField3" and leaves the other fourteen columns as
                        ' stored.
                        If oReceivePayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oReceivePayment.CustomField1)
                            tSQL = tSQL & ",CustomField1=@CustomField1"
                        End If
                        If oReceivePayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oReceivePayment.CustomField2)
                            tSQL = tSQL & ",CustomField2=@CustomField2"
                        End If
                        If oReceivePayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oReceivePayment.CustomField3)
                            tSQL = tSQL & ",CustomField3=@CustomField3"
                        End If
                        If oReceivePayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oReceivePayment.CustomField4)
                            tSQL = tSQL & ",CustomField4=@CustomField4"
                        End If
                        If oReceivePayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oReceivePayment.CustomField5)
                            tSQL = tSQL & ",CustomField5=@CustomField5"
                        End If
                        If oReceivePayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oReceivePayment.CustomField6)
                            tSQL = tSQL & ",CustomField6=@CustomField6"
                        End If
                        If oReceivePayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oReceivePayment.CustomField7)
                            tSQL = tSQL & ",CustomField7=@CustomField7"
                        End If
                        If oReceivePayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oReceivePayment.CustomField8)
                            tSQL = tSQL & ",CustomField8=@CustomField8"
                        End If
                        If oReceivePayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oReceivePayment.CustomField9)
                            tSQL = tSQL & ",CustomField9=@CustomField9"
                        End If
                        If oReceivePayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oReceivePayment.CustomField10)
                            tSQL = tSQL & ",CustomField10=@CustomField10"
                        End If
                        If oReceivePayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oReceivePayment.CustomField11)
                            tSQL = tSQL & ",CustomField11=@CustomField11"
                        End If
                        If oReceivePayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oReceivePayment.CustomField12)
                            tSQL = tSQL & ",CustomField12=@CustomField12"
                        End If
                        If oReceivePayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oReceivePayment.CustomField13)
                            tSQL = tSQL & ",CustomField13=@CustomField13"
                        End If
                        If oReceivePayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oReceivePayment.CustomField14)
                            tSQL = tSQL & ",CustomField14=@CustomField14"
                        End If
                        If oReceivePayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oReceivePayment.CustomField15)
                            tSQL = tSQL & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is set to an empty string on every update, whatever it held
                        ' before. The insert path never writes it.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is appended unconditionally, so the SET list always has at least
                        ' one entry, even when every optional field is empty.
                        tSQL = tSQL & ",LSData=@LSData"
                        ' Removes the stray comma left when TimeCreated was empty. "UPDATE
                        ' receivepayment Set ,EditSequence=@EditSequence,LSData=@LSData" becomes
                        ' "UPDATE receivepayment Set EditSequence=@EditSequence,LSData=@LSData".
                        ' The match is on exact text, so the spelling and spacing of the opening
                        ' string must stay as they are.
                        tSQL = tSQL.Replace("UPDATE receivepayment Set ,", "UPDATE receivepayment Set ")
                        ' UserData is written only when it has a value, so a payment without one
                        ' keeps the stored UserData. Its parameter follows LSData's because its
                        ' placeholder does.
                        If oReceivePayment.UserData <> "" Then
                                ' Appended after the Replace, so this entry never starts the SET
                                ' list and its leading comma is always needed.
                                .Parameters.AddWithValue("@UserData", oReceivePayment.UserData)
                                tSQL = tSQL & ",UserData=@UserData"
                            End If

                            ' The TxnID parameter is added after every SET parameter because its
                            ' placeholder sits in the WHERE clause at the end of the text. Adding
                            ' it earlier would bind the key value to a SET column instead.
                            .Parameters.AddWithValue("@TxnID", If(oReceivePayment.TxnID, ""))
                            ' The WHERE value is derived the same way as in the count query, with
                            ' Nothing becoming "". The update and the check therefore address the
                            ' same rows.
                            tSQL = tSQL & " WHERE TxnID=@TxnID"

                        ' The connection and text are attached only after the whole statement has
                        ' been built.
                        .Connection = oConnAccess
                        ' CommandType Text makes the provider run the string as SQL rather than as
                        ' the name of a stored query.
                        .CommandType = Data.CommandType.Text
                        ' tSQL keeps this text after the assignment, so if execution fails the
                        ' catch logs this exact statement.
                        .CommandText = tSQL
                    End With
                    ' The affected-row count returned here is discarded. An UPDATE that matches no
                    ' row completes without an exception and is still counted below.
                    commandAccess.ExecuteNonQuery()
                    ' The counter after this line is reached only when ExecuteNonQuery returned
                    ' without an exception.
                    commandAccess.Dispose()
                    ' Counts one per UPDATE executed, not the rows it affected.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    ' Both lists are built by concatenation, so they must be emptied here or the
                    ' previous payment's columns would carry over.
                    tSQLvalues = ""
                    tSQLFields = ""
                    ' Unlike the update, the insert names only the columns that have values.
                    ' Absent fields get no value from this statement, and LSData is not written.
                    tSQL = "INSERT INTO receivepayment ( "
                    ' A new command is created for each insert, so no parameter from the count
                    ' query or an earlier payment remains in its collection.
                    commandAccess = New Data.OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID is the only column appended without a leading comma, so it has to
                        ' stay first in both the field list and the value list.
                        If oReceivePayment.TxnID <> "" Then
                            ' Unlike the update path, an empty or Nothing TxnID leaves the TxnID
                            ' column out entirely. The field list then begins with a comma, which
                            ' TrimStart removes later.
                            .Parameters.AddWithValue("@TxnID", oReceivePayment.TxnID)
                            tSQLFields = tSQLFields & "TxnID"
                            tSQLvalues = tSQLvalues & "@TxnID"
                        End If
                        ' From here on every entry carries a leading comma. The order of these
                        ' blocks therefore fixes the column order and the parameter order
                        ' together.
                        If oReceivePayment.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oReceivePayment.TimeCreated))
                            tSQLFields = tSQLFields & ",TimeCreated"
                            tSQLvalues = tSQLvalues & ",@TimeCreated"
                        End If
                        If oReceivePayment.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oReceivePayment.TimeModified))
                            tSQLFields = tSQLFields & ",TimeModified"
                            tSQLvalues = tSQLvalues & ",@TimeModified"
                        End If
                        If oReceivePayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oReceivePayment.EditSequence)
                            tSQLFields = tSQLFields & ",EditSequence"
                            tSQLvalues = tSQLvalues & ",@EditSequence"
                        End If
                        ' Follows the same Int32.Parse rules as the update: "42" binds 42, and "4
                        ' 2" throws, so no insert happens for this payment.
                        If oReceivePayment.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(oReceivePayment.TxnNumber))
                            tSQLFields = tSQLFields & ",TxnNumber"
                            tSQLvalues = tSQLvalues & ",@TxnNumber"
                        End If
                        If oReceivePayment.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oReceivePayment.CustomerRef_ListID)
                            tSQLFields = tSQLFields & ",CustomerRef_ListID"
                            tSQLvalues = tSQLvalues & ",@CustomerRef_ListID"
                        End If
                        If oReceivePayment.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oReceivePayment.CustomerRef_FullName)
                            tSQLFields = tSQLFields & ",CustomerRef_FullName"
                            tSQLvalues = tSQLvalues & ",@CustomerRef_FullName"
                        End If
                        If oReceivePayment.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", oReceivePayment.ARAccountRef_ListID)
                            tSQLFields = tSQLFields & ",ARAccountRef_ListID"
                            tSQLvalues = tSQLvalues & ",@ARAccountRef_ListID"
                        End If
                        If oReceivePayment.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", oReceivePayment.ARAccountRef_FullName)
                            tSQLFields = tSQLFields & ",ARAccountRef_FullName"
                            tSQLvalues = tSQLvalues & ",@ARAccountRef_FullName"
                        End If
                        If oReceivePayment.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oReceivePayment.TxnDate))
                            tSQLFields = tSQLFields & ",TxnDate"
                            tSQLvalues = tSQLvalues & ",@TxnDate"
                        End If
                        If oReceivePayment.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oReceivePayment.RefNumber)
                            tSQLFields = tSQLFields & ",RefNumber"
                            tSQLvalues = tSQLvalues & ",@RefNumber"
                        End If
                        ' The text goes through the same invariant conversion in both branches, so
                        ' a payment yields equal values whether it is inserted now or updated in a
                        ' later run.
                        If oReceivePayment.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oReceivePayment.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            tSQLFields = tSQLFields & ",TotalAmount"
                            tSQLvalues = tSQLvalues & ",@TotalAmount"
                        End If
                        If oReceivePayment.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oReceivePayment.CurrencyRef_ListID)
                            tSQLFields = tSQLFields & ",CurrencyRef_ListID"
                            tSQLvalues = tSQLvalues & ",@CurrencyRef_ListID"
                        End If
                        If oReceivePayment.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oReceivePayment.CurrencyRef_FullName)
                            tSQLFields = tSQLFields & ",CurrencyRef_FullName"
                            tSQLvalues = tSQLvalues & ",@CurrencyRef_FullName"
                        End If
                        If oReceivePayment.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oReceivePayment.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            tSQLFields = tSQLFields & ",ExchangeRate"
                            tSQLvalues = tSQLvalues & ",@ExchangeRate"
                        End If
                        If oReceivePayment.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oReceivePayment.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            tSQLFields = tSQLFields & ",TotalAmountInHomeCurrency"
                            tSQLvalues = tSQLvalues & ",@TotalAmountInHomeCurrency"
                        End If
                        If oReceivePayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", oReceivePayment.PaymentMethodRef_ListID)
                            tSQLFields = tSQLFields & ",PaymentMethodRef_ListID"
                            tSQLvalues = tSQLvalues & ",@PaymentMethodRef_ListID"
                        End If
                        If oReceivePayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", oReceivePayment.PaymentMethodRef_FullName)
                            tSQLFields = tSQLFields & ",PaymentMethodRef_FullName"
                            tSQLvalues = tSQLvalues & ",@PaymentMethodRef_FullName"
                        End If
                        ' The column text and the parameter name differ, as in the update. Both
                        ' lists still advance together by one entry.
                        If oReceivePayment.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", oReceivePayment.Memo)
                            tSQLFields = tSQLFields & ",[Memo]"
                            tSQLvalues = tSQLvalues & ",@FooMemo"
                        End If
                        If oReceivePayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", oReceivePayment.DepositToAccountRef_ListID)
                            tSQLFields = tSQLFields & ",DepositToAccountRef_ListID"
                            tSQLvalues = tSQLvalues & ",@DepositToAccountRef_ListID"
                        End If
                        If oReceivePayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", oReceivePayment.DepositToAccountRef_FullName)
                            tSQLFields = tSQLFields & ",DepositToAccountRef_FullName"
                            tSQLvalues = tSQLvalues & ",@DepositToAccountRef_FullName"
                        End If
                        If oReceivePayment.UnusedPayment <> "" Then
                            .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(oReceivePayment.UnusedPayment, Globalization.CultureInfo.InvariantCulture))
                            tSQLFields = tSQLFields & ",UnusedPayment"
                            tSQLvalues = tSQLvalues & ",@UnusedPayment"
                        End If
                        If oReceivePayment.UnusedCredits <> "" Then
                            .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(oReceivePayment.UnusedCredits, Globalization.CultureInfo.InvariantCulture))
                            tSQLFields = tSQLFields & ",UnusedCredits"
                            tSQLvalues = tSQLvalues & ",@UnusedCredits"
                        End If
                        If oReceivePayment.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", oReceivePayment.CCTII_CreditCardNumber)
                            tSQLFields = tSQLFields & ",CCTII_CreditCardNumber"
                            tSQLvalues = tSQLvalues & ",@CCTII_CreditCardNumber"
                        End If
                        If oReceivePayment.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(oReceivePayment.CCTII_ExpirationMonth))
                            tSQLFields = tSQLFields & ",CCTII_ExpirationMonth"
                            tSQLvalues = tSQLvalues & ",@CCTII_ExpirationMonth"
                        End If
                        If oReceivePayment.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(oReceivePayment.CCTII_ExpirationYear))
                            tSQLFields = tSQLFields & ",CCTII_ExpirationYear"
                            tSQLvalues = tSQLvalues & ",@CCTII_ExpirationYear"
                        End If
                        If oReceivePayment.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", oReceivePayment.CCTII_NameOnCard)
                            tSQLFields = tSQLFields & ",CCTII_NameOnCard"
                            tSQLvalues = tSQLvalues & ",@CCTII_NameOnCard"
                        End If
                        If oReceivePayment.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", oReceivePayment.CCTII_CreditCardAddress)
                            tSQLFields = tSQLFields & ",CCTII_CreditCardAddress"
                            tSQLvalues = tSQLvalues & ",@CCTII_CreditCardAddress"
                        End If
                        If oReceivePayment.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oReceivePayment.CCTII_CreditCardPostalCode)
                            tSQLFields = tSQLFields & ",CCTII_CreditCardPostalCode"
                            tSQLvalues = tSQLvalues & ",@CCTII_CreditCardPostalCode"
                        End If
                        If oReceivePayment.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", oReceivePayment.CCTII_CommercialCardCode)
                            tSQLFields = tSQLFields & ",CCTII_CommercialCardCode"
                            tSQLvalues = tSQLvalues & ",@CCTII_CommercialCardCode"
                        End If
                        If oReceivePayment.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", oReceivePayment.CCTII_TransactionMode)
                            tSQLFields = tSQLFields & ",CCTII_TransactionMode"
                            tSQLvalues = tSQLvalues & ",@CCTII_TransactionMode"
                        End If
                        If oReceivePayment.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oReceivePayment.CCTII_CreditCardTxnType)
                            tSQLFields = tSQLFields & ",CCTII_CreditCardTxnType"
                            tSQLvalues = tSQLvalues & ",@CCTII_CreditCardTxnType"
                        End If
                        ' CCTRI_ResultCode uses Int32.Parse in both branches, so text that fails
                        ' here would also fail on the update path.
                        If oReceivePayment.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(oReceivePayment.CCTRI_ResultCode))
                            tSQLFields = tSQLFields & ",CCTRI_ResultCode"
                            tSQLvalues = tSQLvalues & ",@CCTRI_ResultCode"
                        End If
                        If oReceivePayment.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", oReceivePayment.CCTRI_ResultMessage)
                            tSQLFields = tSQLFields & ",CCTRI_ResultMessage"
                            tSQLvalues = tSQLvalues & ",@CCTRI_ResultMessage"
                        End If
                        If oReceivePayment.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oReceivePayment.CCTRI_CreditCardTransID)
                            tSQLFields = tSQLFields & ",CCTRI_CreditCardTransID"
                            tSQLvalues = tSQLvalues & ",@CCTRI_CreditCardTransID"
                        End If
                        If oReceivePayment.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oReceivePayment.CCTRI_MerchantAccountNumber)
                            tSQLFields = tSQLFields & ",CCTRI_MerchantAccountNumber"
                            tSQLvalues = tSQLvalues & ",@CCTRI_MerchantAccountNumber"
                        End If
                        If oReceivePayment.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oReceivePayment.CCTRI_AuthorizationCode)
                            tSQLFields = tSQLFields & ",CCTRI_AuthorizationCode"
                            tSQLvalues = tSQLvalues & ",@CCTRI_AuthorizationCode"
                        End If
                        If oReceivePayment.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", oReceivePayment.CCTRI_AVSStreet)
                            tSQLFields = tSQLFields & ",CCTRI_AVSStreet"
                            tSQLvalues = tSQLvalues & ",@CCTRI_AVSStreet"
                        End If
                        If oReceivePayment.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", oReceivePayment.CCTRI_AVSZip)
                            tSQLFields = tSQLFields & ",CCTRI_AVSZip"
                            tSQLvalues = tSQLvalues & ",@CCTRI_AVSZip"
                        End If
                        If oReceivePayment.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oReceivePayment.CCTRI_CardSecurityCodeMatch)
                            tSQLFields = tSQLFields & ",CCTRI_CardSecurityCodeMatch"
                            tSQLvalues = tSQLvalues & ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If oReceivePayment.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", oReceivePayment.CCTRI_ReconBatchID)
                            tSQLFields = tSQLFields & ",CCTRI_ReconBatchID"
                            tSQLvalues = tSQLvalues & ",@CCTRI_ReconBatchID"
                        End If
                        If oReceivePayment.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(oReceivePayment.CCTRI_PaymentGroupingCode))
                            tSQLFields = tSQLFields & ",CCTRI_PaymentGroupingCode"
                            tSQLvalues = tSQLvalues & ",@CCTRI_PaymentGroupingCode"
                        End If
                        If oReceivePayment.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", oReceivePayment.CCTRI_PaymentStatus)
                            tSQLFields = tSQLFields & ",CCTRI_PaymentStatus"
                            tSQLvalues = tSQLvalues & ",@CCTRI_PaymentStatus"
                        End If
                        If oReceivePayment.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oReceivePayment.CCTRI_TxnAuthorizationTime))
                            tSQLFields = tSQLFields & ",CCTRI_TxnAuthorizationTime"
                            tSQLvalues = tSQLvalues & ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If oReceivePayment.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(oReceivePayment.CCTRI_TxnAuthorizationStamp))
                            tSQLFields = tSQLFields & ",CCTRI_TxnAuthorizationStamp"
                            tSQLvalues = tSQLvalues & ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If oReceivePayment.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", oReceivePayment.CCTRI_ClientTransID)
                            tSQLFields = tSQLFields & ",CCTRI_ClientTransID"
                            tSQLvalues = tSQLvalues & ",@CCTRI_ClientTransID"
                        End If
                        If oReceivePayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oReceivePayment.ExternalGUID)
                            tSQLFields = tSQLFields & ",ExternalGUID"
                            tSQLvalues = tSQLvalues & ",@ExternalGUID"
                        End If
                        ' Custom fields with no value are absent from the column list. The new row
                        ' gets whatever the table supplies for an omitted column.
                        If oReceivePayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oReceivePayment.CustomField1)
                            tSQLFields = tSQLFields & ",CustomField1"
                            tSQLvalues = tSQLvalues & ",@CustomField1"
                        End If
                        If oReceivePayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oReceivePayment.CustomField2)
                            tSQLFields = tSQLFields & ",CustomField2"
                            tSQLvalues = tSQLvalues & ",@CustomField2"
                        End If
                        If oReceivePayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oReceivePayment.CustomField3)
                            tSQLFields = tSQLFields & ",CustomField3"
                            tSQLvalues = tSQLvalues & ",@CustomField3"
                        End If
                        If oReceivePayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oReceivePayment.CustomField4)
                            tSQLFields = tSQLFields & ",CustomField4"
                            tSQLvalues = tSQLvalues & ",@CustomField4"
                        End If
                        If oReceivePayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oReceivePayment.CustomField5)
                            tSQLFields = tSQLFields & ",CustomField5"
                            tSQLvalues = tSQLvalues & ",@CustomField5"
                        End If
                        If oReceivePayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oReceivePayment.CustomField6)
                            tSQLFields = tSQLFields & ",CustomField6"
                            tSQLvalues = tSQLvalues & ",@CustomField6"
                        End If
                        If oReceivePayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oReceivePayment.CustomField7)
                            tSQLFields = tSQLFields & ",CustomField7"
                            tSQLvalues = tSQLvalues & ",@CustomField7"
                        End If
                        If oReceivePayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oReceivePayment.CustomField8)
                            tSQLFields = tSQLFields & ",CustomField8"
                            tSQLvalues = tSQLvalues & ",@CustomField8"
                        End If
                        If oReceivePayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oReceivePayment.CustomField9)
                            tSQLFields = tSQLFields & ",CustomField9"
                            tSQLvalues = tSQLvalues & ",@CustomField9"
                        End If
                        If oReceivePayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oReceivePayment.CustomField10)
                            tSQLFields = tSQLFields & ",CustomField10"
                            tSQLvalues = tSQLvalues & ",@CustomField10"
                        End If
                        If oReceivePayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oReceivePayment.CustomField11)
                            tSQLFields = tSQLFields & ",CustomField11"
                            tSQLvalues = tSQLvalues & ",@CustomField11"
                        End If
                        If oReceivePayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oReceivePayment.CustomField12)
                            tSQLFields = tSQLFields & ",CustomField12"
                            tSQLvalues = tSQLvalues & ",@CustomField12"
                        End If
                        If oReceivePayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oReceivePayment.CustomField13)
                            tSQLFields = tSQLFields & ",CustomField13"
                            tSQLvalues = tSQLvalues & ",@CustomField13"
                        End If
                        If oReceivePayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oReceivePayment.CustomField14)
                            tSQLFields = tSQLFields & ",CustomField14"
                            tSQLvalues = tSQLvalues & ",@CustomField14"
                        End If
                        If oReceivePayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oReceivePayment.CustomField15)
                            tSQLFields = tSQLFields & ",CustomField15"
                            tSQLvalues = tSQLvalues & ",@CustomField15"
                        End If
                        ' UserData is the last column. Any column added after it must keep the
                        ' leading-comma pattern used by every entry except TxnID.
                        If oReceivePayment.UserData <> "" Then
                            ' UserData is inserted whenever it has a value. gSupportUserDataField
                            ' only decides whether the count query runs, not whether this column
                            ' is written.
                            .Parameters.AddWithValue("@UserData", oReceivePayment.UserData)
                            tSQLFields = tSQLFields & ",UserData"
                            tSQLvalues = tSQLvalues & ",@UserData"
                        End If

                        ' Fields and placeholders are appended in step, so column k always pairs
                        ' with placeholder k and parameter k. Example: a payment with only TxnID
                        ' and TotalAmount "125.50" gives "INSERT INTO receivepayment (
                        ' TxnID,TotalAmount ) VALUES ( @TxnID,@TotalAmount )", with the string and
                        ' then the decimal 125.50 bound in that order.
                        tSQL = tSQL & tSQLFields.TrimStart(","c) & " ) VALUES ( " & tSQLvalues.TrimStart(","c) & " )"
                        ' When every field is empty, the joined text is "INSERT INTO
                        ' receivepayment (  ) VALUES (  )", with no parameters bound.
                        .Connection = oConnAccess
                        .CommandType = Data.CommandType.Text
                        .CommandText = tSQL

                    End With
                    ' Runs this payment's single insert. The new row's TxnID is whatever was bound
                    ' above, or absent if TxnID was empty.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counts one per INSERT executed.
                    GlobalVariable.gRowsAdded += 1
                End If

            Catch er As Exception
                ' The field may still hold a command from an earlier step of this payment, such as
                ' the count command. Dispose is called on whichever command it holds.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log carries the statement text but not the parameter values. The loop then
                ' continues with the next payment, so one bad record does not stop the run.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & oReceivePayment.TxnID & ". " & tSQL & " " & er.Message, gMyName, False)
                ' Also reports the failure under TableNameQB, separately from the text log. This
                ' report carries only the exception message, not the SQL.
                NewError(TableNameQB, "Populating Access", er.Message, "", Nothing)
            End Try
        Next

        'loop thru the array and insert each LinkedTxn and AppliedToTxnRet
        If gSupportSubTablesPopulate = True Then
            ' This pass walks the whole list again in the same order. It includes payments whose
            ' own row failed in the first pass, and their child rows are still deleted and
            ' rewritten.
            For Each oReceivePayment In _receivePaymentList
                ' A payment with an empty applied-to list only has its stored applied-to rows
                ' deleted, in the Else branch below.
                If oReceivePayment.appliedToTxnRetList.Count > 0 Then
                    ' One Try wraps all applied-to and linked inserts of a payment, so they
                    ' succeed or stop together at the first exception.
                    Try
                        ' Checked once per payment only. Once a payment's child writing starts, it
                        ' runs to its end or to an error.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Leaves the method. Payments later in the list keep their stored
                            ' child rows untouched.
                            Exit Sub
                        End If
                        ' The inserts below make no existence check of their own, so this call has
                        ' to come before them. It is keyed by the payment's TxnID.
                        DeleteChildRecordFromDB("appliedtotxnret", oReceivePayment.TxnID)
                        ' Unlike the first pass, this message is raised once per payment, not once
                        ' per row written.
                        RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")

                        ' These counters restart for every payment, so RecordEvent here reports
                        ' progress within one payment's applied-to list, not across the run.
                        ' gRecordSent is not changed in this pass.
                        Dim cnt As Long = 0
                        ' With 3 applied-to entries, RecordEvent reports 1 of 3, 2 of 3 and 3 of
                        ' 3, then starts again at 1 for the next payment.
                        Dim cntTotal As Long = oReceivePayment.appliedToTxnRetList.Count
                        ' Rows are inserted in the order of appliedToTxnRetList, one INSERT per
                        ' entry.
                        For Each obj In oReceivePayment.appliedToTxnRetList
                            cnt += 1
                            RaiseEvent RecordEvent(cnt, cntTotal)

                            ' Cleared for each applied-to row, because every row gets its own
                            ' INSERT built by concatenation.
                            tSQLvalues = ""
                            tSQLFields = ""
                            tSQL = "INSERT INTO appliedtotxnret ( "
                            commandAccess = New Data.OleDb.OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' This TxnID is the applied-to transaction's own ID, not the
                                ' payment's.
                                If obj.TxnID <> "" Then
                                    ' When the applied-to TxnID is empty, it is left out of this
                                    ' row. The linkedtxnret delete further down is still called
                                    ' with obj.TxnID as it stands.
                                    .Parameters.AddWithValue("@TxnID", obj.TxnID)
                                    tSQLFields = tSQLFields & "TxnID"
                                    tSQLvalues = tSQLvalues & "@TxnID"
                                End If
                                ' TxnType is stored as received, without any check against known
                                ' types.
                                If obj.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", obj.TxnType)
                                    tSQLFields = tSQLFields & ",TxnType"
                                    tSQLvalues = tSQLvalues & ",@TxnType"
                                End If
                                ' Child-row dates are parsed with the current culture, like the
                                ' payment's own dates.
                                If obj.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(obj.TxnDate))
                                    tSQLFields = tSQLFields & ",TxnDate"
                                    tSQLvalues = tSQLvalues & ",@TxnDate"
                                End If
                                If obj.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", obj.RefNumber)
                                    tSQLFields = tSQLFields & ",RefNumber"
                                    tSQLvalues = tSQLvalues & ",@RefNumber"
                                End If
                                If obj.BalanceRemaining <> "" Then
                                    ' Amount fields on the child rows are converted to decimals
                                    ' with the current culture; unreadable text throws and ends
                                    ' this payment's child writing.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(obj.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    tSQLFields = tSQLFields & ",BalanceRemaining"
                                    tSQLvalues = tSQLvalues & ",@BalanceRemaining"
                                End If
                                ' Every amount column in this row, BalanceRemaining included, goes
                                ' through Convert.ToDecimal with the invariant culture. "250.00"
                                ' therefore binds 250.00 whatever the machine's settings.
                                If obj.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(obj.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    tSQLFields = tSQLFields & ",CreditRemaining"
                                    tSQLvalues = tSQLvalues & ",@CreditRemaining"
                                End If
                                If obj.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(obj.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    tSQLFields = tSQLFields & ",CreditRemainingInHomeCurrency"
                                    tSQLvalues = tSQLvalues & ",@CreditRemainingInHomeCurrency"
                                End If
                                If obj.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(obj.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    tSQLFields = tSQLFields & ",RefundAmountInHomeCurrency"
                                    tSQLvalues = tSQLvalues & ",@RefundAmountInHomeCurrency"
                                End If
                                ' The applied amount follows the same invariant rule. An empty
                                ' Amount omits the column rather than writing 0.
                                If obj.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(obj.Amount, Globalization.CultureInfo.InvariantCulture))
                                    tSQLFields = tSQLFields & ",Amount"
                                    tSQLvalues = tSQLvalues & ",@Amount"
                                End If
                                If obj.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(obj.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    tSQLFields = tSQLFields & ",DiscountAmount"
                                    tSQLvalues = tSQLvalues & ",@DiscountAmount"
                                End If
                                ' Discount account and class references use the ListID/FullName
                                ' pattern of the payment's own references, with each column
                                ' checked on its own.
                                If obj.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", obj.DiscountAccountRef_ListID)
                                    tSQLFields = tSQLFields & ",DiscountAccountRef_ListID"
                                    tSQLvalues = tSQLvalues & ",@DiscountAccountRef_ListID"
                                End If
                                If obj.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", obj.DiscountAccountRef_FullName)
                                    tSQLFields = tSQLFields & ",DiscountAccountRef_FullName"
                                    tSQLvalues = tSQLvalues & ",@DiscountAccountRef_FullName"
                                End If
                                If obj.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", obj.DiscountClassRef_ListID)
                                    tSQLFields = tSQLFields & ",DiscountClassRef_ListID"
                                    tSQLvalues = tSQLvalues & ",@DiscountClassRef_ListID"
                                End If
                                If obj.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", obj.DiscountClassRef_FullName)
                                    tSQLFields = tSQLFields & ",DiscountClassRef_FullName"
                                    tSQLvalues = tSQLvalues & ",@DiscountClassRef_FullName"
                                End If
                                ' PARENT_IDKEY is written as it stands on the child object; this
                                ' method never sets it from the payment.
                                If obj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", obj.PARENT_IDKEY)
                                    tSQLFields = tSQLFields & ",PARENT_IDKEY"
                                    tSQLvalues = tSQLvalues & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an unset sequence number and leaves the column out. Any
                                ' other value is bound as a string, so 3 is sent as "3".
                                If obj.SeqNum <> -1 Then
                                    ' ToString makes the bound value text. 0 is a valid sequence
                                    ' number and is written as "0"; only -1 is skipped.
                                    .Parameters.AddWithValue("@SeqNum", obj.SeqNum.ToString)
                                    tSQLFields = tSQLFields & ",SeqNum"
                                    tSQLvalues = tSQLvalues & ",@SeqNum"
                                End If

                                ' The column list, the placeholder list and the parameter order
                                ' all come from the same sequence of checks, so they always line
                                ' up.
                                tSQL = tSQL & tSQLFields.TrimStart(","c) & " ) VALUES ( " & tSQLvalues.TrimStart(","c) & " )"
                                ' An applied-to object with every field empty and SeqNum -1 yields
                                ' "INSERT INTO appliedtotxnret (  ) VALUES (  )".
                                .Connection = oConnAccess
                                .CommandType = Data.CommandType.Text
                                .CommandText = tSQL

                            End With
                            ' The applied-to row is written before its linkedtxnret rows are
                            ' deleted and rebuilt below.
                            commandAccess.ExecuteNonQuery()
                            ' Disposed after each statement; a new command is made for the next
                            ' insert.
                            commandAccess.Dispose()

                            'now do the LinkedTxn
                            DeleteChildRecordFromDB("linkedtxnret", obj.TxnID)
                            ' Each linked transaction becomes one linkedtxnret row, built with the
                            ' same rules as the applied-to rows.
                            For Each objL As LinkedTxn In obj.linkedTxnList
                                ' The linkedtxnret delete above is keyed by the applied-to
                                ' transaction's TxnID. When two payments in the list apply to the
                                ' same transaction, the later payment's linked rows replace the
                                ' earlier ones. An empty linkedTxnList still gets the delete and
                                ' no inserts.
                                tSQLvalues = ""
                                tSQLFields = ""
                                tSQL = "INSERT INTO linkedtxnret ( "
                                commandAccess = New Data.OleDb.OleDbCommand()
                                With commandAccess
                                    .Parameters.Clear()

                                    ' On a linked row, TxnID identifies the linked transaction
                                    ' itself, not the payment or the applied-to transaction.
                                    If objL.TxnID <> "" Then
                                        .Parameters.AddWithValue("@TxnID", objL.TxnID)
                                        tSQLFields = tSQLFields & "TxnID"
                                        tSQLvalues = tSQLvalues & "@TxnID"
                                    End If
                                    If objL.TxnType <> "" Then
                                        .Parameters.AddWithValue("@TxnType", objL.TxnType)
                                        tSQLFields = tSQLFields & ",TxnType"
                                        tSQLvalues = tSQLvalues & ",@TxnType"
                                    End If
                                    ' Parsed with the current culture. Text it cannot read throws
                                    ' and ends this payment's child writing.
                                    If objL.TxnDate <> "" Then
                                        .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(objL.TxnDate))
                                        tSQLFields = tSQLFields & ",TxnDate"
                                        tSQLvalues = tSQLvalues & ",@TxnDate"
                                    End If
                                    If objL.RefNumber <> "" Then
                                        .Parameters.AddWithValue("@RefNumber", objL.RefNumber)
                                        tSQLFields = tSQLFields & ",RefNumber"
                                        tSQLvalues = tSQLvalues & ",@RefNumber"
                                    End If
                                    ' LinkType is bound as the text received.
                                    If objL.LinkType <> "" Then
                                        .Parameters.AddWithValue("@LinkType", objL.LinkType)
                                        tSQLFields = tSQLFields & ",LinkType"
                                        tSQLvalues = tSQLvalues & ",@LinkType"
                                    End If
                                    ' Uses the same invariant decimal conversion as the applied-to
                                    ' amounts, so "1,000.00" binds 1000.00.
                                    If objL.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(objL.Amount, Globalization.CultureInfo.InvariantCulture))
                                        tSQLFields = tSQLFields & ",Amount"
                                        tSQLvalues = tSQLvalues & ",@Amount"
                                    End If
                                    ' Like the applied-to rows, PARENT_IDKEY is written only when
                                    ' the linked object already carries it.
                                    If objL.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", objL.PARENT_IDKEY)
                                        tSQLFields = tSQLFields & ",PARENT_IDKEY"
                                        tSQLvalues = tSQLvalues & ",@PARENT_IDKEY"
                                    End If
                                    ' Same rule as the applied-to rows: -1 leaves SeqNum out, and
                                    ' any other value is sent as its string form.
                                    If objL.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", objL.SeqNum.ToString)
                                        tSQLFields = tSQLFields & ",SeqNum"
                                        tSQLvalues = tSQLvalues & ",@SeqNum"
                                    End If

                                    ' Same pairing as above: fields, placeholders and parameters
                                    ' are appended together, with TxnID as the only entry without
                                    ' a leading comma.
                                    tSQL = tSQL & tSQLFields.TrimStart(","c) & " ) VALUES ( " & tSQLvalues.TrimStart(","c) & " )"
                                    .Connection = oConnAccess
                                    .CommandType = Data.CommandType.Text
                                    .CommandText = tSQL

                                End With
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()
                            Next
                        Next
                    Catch er As Exception
                        ' May dispose an applied-to or a linked command, depending on which
                        ' statement was in progress.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' tSQL holds the last statement built. That may be an applied-to or linked
                        ' insert rather than the payment's own statement. An error in any child
                        ' statement ends the child writing for this payment only; statements
                        ' already run for it are not undone, and the loop goes on with the next
                        ' payment.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & oReceivePayment.TxnID & ". " & tSQL & " " & er.Message, gMyName, False)
                        ' Uses the same pair of log entry and NewError as the first pass. A child
                        ' failure is told apart from a payment failure only by the statement text
                        ' in the log.
                        NewError(TableNameQB, "Populating Access", er.Message, "", Nothing)
                    End Try
                Else
                    ' For a payment with no applied-to entries, only appliedtotxnret rows keyed by
                    ' its TxnID are removed. linkedtxnret rows are untouched, since those deletes
                    ' are keyed by applied-to TxnIDs. This call sits outside any Try and has no
                    ' gCancel check, so an exception from it leaves AccessPopulate and skips the
                    ' remaining payments.
                    DeleteChildRecordFromDB("appliedtotxnret", oReceivePayment.TxnID)
                End If
            Next
        End If

    End Sub
#End Region

End Class
