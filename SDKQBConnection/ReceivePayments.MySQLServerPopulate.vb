Imports MySql.Data.MySqlClient
Partial Public Class ReceivePayments
    ''' <summary>
    ''' Writes each payment in the list to the receivepayment table, updating the row when its TxnID
    ''' already exists and inserting it otherwise. When gSupportSubTablesPopulate is set, a second
    ''' pass then writes each payment's applied-to transactions and their linked transactions. The
    ''' oConnMySQL connection must already be open, because this method never opens or closes it.
    ''' </summary>
    Private Sub MySQLServerPopulate(_receivePaymentList As List(Of ReceivePayment))
        '-----------------------------------------------------------------------------------------
        '   Populate data in MySQL database
        '-----------------------------------------------------------------------------------------
        Dim sSQLFields As String = ""
        ' Holds the "@Name" placeholder list for INSERT statements. It is built in step with
        ' sSQLFields so that the column list and the VALUES list stay the same length and order.
        Dim sCounter As String = ""
        '     mySQL part
        Dim sSQLcmdMySQL As String = ""
        ' sSQLcmdMySQL1 carries only the COUNT query text. Because it is kept apart from
        ' sSQLcmdMySQL, a failure in the existence check reaches the Catch with the write
        ' statement still at the empty value set near the top of the loop, so the log shows no
        ' query text for that case.
        Dim sSQLcmdMySQL1 As String = ""
        ' Typed as Object because it holds the raw ExecuteScalar result. It is declared outside
        ' the loop, so it keeps its value between payments whenever the existence check below is
        ' skipped.
        Dim sCountCmdMySQL As Object = 0
        ' Payments are handled in list order. If the same TxnID appears twice, the first one
        ' inserts the row and the second finds it through the count query and updates it.
        For Each oReceivePaymentSet As ReceivePayment In _receivePaymentList
            ' Each payment gets its own Try. An exception from the count query, from parsing any
            ' field, or from the write itself ends only this payment's main-row work, and the
            ' Catch at the bottom logs it and moves on.
            Try
                ' Cancellation is checked once per payment, before any SQL runs for it. Exit Sub
                ' also skips the whole sub-table pass below.
                If gCancel = True Then
                    ' The event is raised before leaving so listeners learn the run stopped.
                    ' Payments earlier in the list keep whatever rows were already written for
                    ' them.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves from inside both the Try and the For Each. The sub-table
                    ' pass at the end of this method then never starts, and the progress counters
                    ' stay at the values they had reached.
                    Exit Sub
                End If
                ' The counter goes up before any work is done, so a payment that later fails in
                ' the Catch is still counted in the progress total.
                gRecordSent += 1
                ' This is reset so the error log below shows an empty statement if the failure
                ' happens before any UPDATE or INSERT text is built.
                sSQLcmdMySQL = ""
                ' The same status text is raised for every payment. Only the RecordEvent that
                ' follows tells listeners how far the loop has got.
                RaiseEvent StatusEvent("Sending to database: ReceivePayment")
                ' gRecordSent is never reset in this method, so the first event shows whatever
                ' count it carried in, plus one. Example: entering with 0 and a list of 3,
                ' listeners see 1, 2 and 3 against gtotalRecord.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs only when one of these two settings holds or a refresh is writing. When none
                ' holds, the count is never queried in this method and stays at its initial 0, so
                ' every payment goes down the insert path.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    '     mySQL part
                    'Check for existing record in DB by using the Count of TxnID values that matches ours
                    sSQLcmdMySQL1 = "SELECT COUNT(*) FROM receivepayment WHERE TxnID = @TxnID"
                    ' TxnID is passed as a parameter, not spliced into the text, so quotes or
                    ' other SQL characters in an id cannot change the statement.
                    commandMySQL = New MySqlCommand(sSQLcmdMySQL1, oConnMySQL)
                    ' The TxnID value is bound by name to the @TxnID placeholder in the count
                    ' text. The command is new for each payment, so this is the only parameter it
                    ' holds.
                    commandMySQL.Parameters.AddWithValue("@TxnID", oReceivePaymentSet.TxnID)
                    ' ExecuteScalar returns the first column of the first row. A COUNT(*) query
                    ' always yields exactly one row, so the result is a number, 0 when no stored
                    ' row has this TxnID.
                    sCountCmdMySQL = commandMySQL.ExecuteScalar()
                    ' The count command is released at once. commandMySQL is a shared variable,
                    ' and the update or insert step below overwrites it with a new command.
                    commandMySQL.Dispose()
                End If
                ' COUNT(*) comes back boxed, and the comparison with 0 is resolved at run time.
                ' Any count above 0 takes the update path, and if it is 2 or more, the UPDATE
                ' changes every row with that TxnID.
                If sCountCmdMySQL > 0 Then 'Update
                    'Build UPDATE portion of the SQL String
                    sSQLcmdMySQL = "UPDATE receivepayment Set "
                    ' A new command is created for each payment, so parameters from an earlier
                    ' payment never carry over into this statement.
                    commandMySQL = New MySqlCommand()
                    ' Inside this With block, every bare .Parameters, .Connection and .CommandText
                    ' refers to the new update command, not to the count command released above.
                    With commandMySQL
                        ' On a freshly created command the parameter collection is already empty,
                        ' so this Clear leaves it as it was.
                        .Parameters.Clear()
                        ' Only non-empty values are written. On update, an empty property leaves
                        ' the existing column untouched rather than clearing it. In VB, a string
                        ' that is Nothing also compares equal to "", so Nothing is skipped the
                        ' same way.
                        If oReceivePaymentSet.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' parse throws FormatException, which is caught below, and the whole
                            ' payment is skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oReceivePaymentSet.TimeCreated))
                            ' TimeCreated is the only SET item written without a leading comma, so
                            ' it must stay first in this list. Moved later, it would be glued to
                            ' the item before it, producing text such as
                            ' EditSequence=@EditSequenceTimeCreated =@TimeCreated.
                            sSQLcmdMySQL = sSQLcmdMySQL & "TimeCreated =@TimeCreated"
                        End If
                        ' Each SET item pairs a column with a placeholder of the same name.
                        ' MySqlCommand binds parameters by name, so a placeholder with no matching
                        ' AddWithValue makes ExecuteNonQuery fail for the whole payment.
                        If oReceivePaymentSet.TimeModified <> "" Then
                            ' The parsed DateTime, not the raw text, is what reaches the
                            ' TimeModified column, so its stored form follows the column type
                            ' rather than the text's format.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oReceivePaymentSet.TimeModified))
                            ' Each later column brings its own leading comma. Example: with only
                            ' TimeCreated and TimeModified set, the text so far reads "UPDATE
                            ' receivepayment Set TimeCreated
                            ' =@TimeCreated,TimeModified=@TimeModified".
                            sSQLcmdMySQL = sSQLcmdMySQL & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is written as the text received, with no parsing, so any
                        ' non-empty value passes through to the column unchanged.
                        If oReceivePaymentSet.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oReceivePaymentSet.EditSequence)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",EditSequence=@EditSequence"
                        End If
                        ' The emptiness check runs before Integer.Parse, so an empty TxnNumber
                        ' never raises a parse error. Only non-empty text that is not a plain
                        ' whole number can fail here.
                        If oReceivePaymentSet.TxnNumber <> "" Then
                            ' Integer.Parse accepts only whole numbers within the Int32 range.
                            ' "12.0" throws FormatException, and anything above 2147483647 throws
                            ' OverflowException. Either one sends the payment to the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oReceivePaymentSet.TxnNumber))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",TxnNumber=@TxnNumber"
                        End If
                        ' The ListID and FullName of each reference are checked separately. If
                        ' only FullName is empty, the update writes the new ListID and keeps
                        ' whatever FullName the row held before.
                        If oReceivePaymentSet.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oReceivePaymentSet.CustomerRef_ListID)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If oReceivePaymentSet.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oReceivePaymentSet.CustomerRef_FullName)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        ' The accounts-receivable reference follows the same two-column pattern as
                        ' the customer reference, and each half is written only when it is
                        ' non-empty.
                        If oReceivePaymentSet.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", oReceivePaymentSet.ARAccountRef_ListID)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If
                        If oReceivePaymentSet.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", oReceivePaymentSet.ARAccountRef_FullName)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If
                        ' TxnDate goes through the same current-culture Convert.ToDateTime as
                        ' TimeCreated. Text such as 03/04 can therefore be read as March 4 on one
                        ' machine and April 3 on another, depending on regional settings.
                        If oReceivePaymentSet.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oReceivePaymentSet.TxnDate))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is bound as a string parameter, so a value such as 00123
                        ' reaches the database with its leading zeros as written.
                        If oReceivePaymentSet.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oReceivePaymentSet.RefNumber)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",RefNumber=@RefNumber"
                        End If
                        If oReceivePaymentSet.TotalAmount <> "" Then
                            ' Amounts are converted to Decimal so MySQL receives an exact numeric
                            ' value rather than text. The parse uses the invariant culture, so a
                            ' period is the decimal separator on any machine.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oReceivePaymentSet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            ' Example: a TotalAmount of "1,234.50" parses to 1234.50 under the
                            ' invariant culture, "12.5" parses to 12.5, and text such as "abc"
                            ' throws FormatException, which sends the payment to the Catch.
                            sSQLcmdMySQL = sSQLcmdMySQL & ",TotalAmount=@TotalAmount"
                        End If
                        ' The currency reference is optional. When both halves are empty, the
                        ' currency columns of an updated row are left as they were.
                        If oReceivePaymentSet.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oReceivePaymentSet.CurrencyRef_ListID)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If oReceivePaymentSet.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oReceivePaymentSet.CurrencyRef_FullName)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is parsed like the amounts, with the invariant culture, so
                        ' "1.25" becomes 1.25 whatever the machine's own decimal separator is.
                        If oReceivePaymentSet.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oReceivePaymentSet.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",ExchangeRate=@ExchangeRate"
                        End If
                        ' TotalAmountInHomeCurrency is parsed on its own. Nothing here checks it
                        ' against TotalAmount and ExchangeRate, so the stored values are whatever
                        ' the payment object carried.
                        If oReceivePaymentSet.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oReceivePaymentSet.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        ' The payment method ListID and FullName are written independently, like
                        ' the other references, so either half can change without the other.
                        If oReceivePaymentSet.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", oReceivePaymentSet.PaymentMethodRef_ListID)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If
                        If oReceivePaymentSet.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", oReceivePaymentSet.PaymentMethodRef_FullName)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If
                        ' Memo is bound as a parameter, so apostrophes or line breaks in it are
                        ' sent as data and not as part of the SQL text.
                        If oReceivePaymentSet.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", oReceivePaymentSet.Memo)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",Memo=@Memo"
                        End If
                        If oReceivePaymentSet.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", oReceivePaymentSet.DepositToAccountRef_ListID)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If
                        If oReceivePaymentSet.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", oReceivePaymentSet.DepositToAccountRef_FullName)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If
                        ' UnusedPayment and UnusedCredits are parsed as Decimal with the invariant
                        ' culture. A value of "0.00" is non-empty, so it is written as 0 and does
                        ' overwrite the stored value.
                        If oReceivePaymentSet.UnusedPayment <> "" Then
                            .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(oReceivePaymentSet.UnusedPayment, Globalization.CultureInfo.InvariantCulture))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",UnusedPayment=@UnusedPayment"
                        End If
                        If oReceivePaymentSet.UnusedCredits <> "" Then
                            .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(oReceivePaymentSet.UnusedCredits, Globalization.CultureInfo.InvariantCulture))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",UnusedCredits=@UnusedCredits"
                        End If
                        ' The card fields from here to CCTII_CreditCardTxnType are passed through
                        ' as text, except the expiration month and year, which are parsed as
                        ' integers.
                        If oReceivePaymentSet.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", oReceivePaymentSet.CCTII_CreditCardNumber)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        If oReceivePaymentSet.CCTII_ExpirationMonth <> "" Then
                            ' The expiration month and year are stored as integers, so a value
                            ' such as "07" is written as 7.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(oReceivePaymentSet.CCTII_ExpirationMonth))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        ' Integer.Parse allows surrounding spaces, so an expiration year of " 30 "
                        ' is written as 30. A year with a decimal point or letters fails the whole
                        ' payment.
                        If oReceivePaymentSet.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(oReceivePaymentSet.CCTII_ExpirationYear))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If oReceivePaymentSet.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", oReceivePaymentSet.CCTII_NameOnCard)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If oReceivePaymentSet.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", oReceivePaymentSet.CCTII_CreditCardAddress)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If oReceivePaymentSet.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oReceivePaymentSet.CCTII_CreditCardPostalCode)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If oReceivePaymentSet.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", oReceivePaymentSet.CCTII_CommercialCardCode)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        ' TransactionMode and CreditCardTxnType are stored as text. Nothing here
                        ' checks them against a set of allowed values.
                        If oReceivePaymentSet.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", oReceivePaymentSet.CCTII_TransactionMode)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If oReceivePaymentSet.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oReceivePaymentSet.CCTII_CreditCardTxnType)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        ' CCTRI_ResultCode is parsed with Integer.Parse, which accepts a leading
                        ' sign, so "-5" becomes -5, while "5.0" throws FormatException.
                        If oReceivePaymentSet.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(oReceivePaymentSet.CCTRI_ResultCode))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        ' The result message, and the text identifiers that follow it up to
                        ' CCTRI_ReconBatchID, are plain text columns written as received.
                        If oReceivePaymentSet.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", oReceivePaymentSet.CCTRI_ResultMessage)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If oReceivePaymentSet.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oReceivePaymentSet.CCTRI_CreditCardTransID)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If oReceivePaymentSet.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oReceivePaymentSet.CCTRI_MerchantAccountNumber)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If oReceivePaymentSet.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oReceivePaymentSet.CCTRI_AuthorizationCode)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If oReceivePaymentSet.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", oReceivePaymentSet.CCTRI_AVSStreet)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If oReceivePaymentSet.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", oReceivePaymentSet.CCTRI_AVSZip)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If oReceivePaymentSet.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oReceivePaymentSet.CCTRI_CardSecurityCodeMatch)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If oReceivePaymentSet.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", oReceivePaymentSet.CCTRI_ReconBatchID)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        ' The payment grouping code is parsed as an integer like the result code.
                        ' A blank value leaves the column alone on update.
                        If oReceivePaymentSet.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(oReceivePaymentSet.CCTRI_PaymentGroupingCode))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If oReceivePaymentSet.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", oReceivePaymentSet.CCTRI_PaymentStatus)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        If oReceivePaymentSet.CCTRI_TxnAuthorizationTime <> "" Then
                            ' This uses the same culture-dependent date parsing as TimeCreated. A
                            ' bad value here fails the entire payment, not just this column.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oReceivePaymentSet.CCTRI_TxnAuthorizationTime))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If oReceivePaymentSet.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' The authorization stamp is parsed as Int32, so a stamp above
                            ' 2147483647 raises OverflowException and the payment row is not
                            ' written.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(oReceivePaymentSet.CCTRI_TxnAuthorizationStamp))
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If oReceivePaymentSet.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", oReceivePaymentSet.CCTRI_ClientTransID)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        ' ExternalGUID is passed as text, not parsed as a Guid, so any non-empty
                        ' string is accepted here and only the database can reject it.
                        If oReceivePaymentSet.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oReceivePaymentSet.ExternalGUID)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' CustomField1 through CustomField15 each follow the same pattern. A
                        ' custom field set to an empty string cannot clear a stored custom value
                        ' through this update.
                        If oReceivePaymentSet.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oReceivePaymentSet.CustomField1)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField1=@CustomField1"
                        End If
                        If oReceivePaymentSet.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oReceivePaymentSet.CustomField2)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField2=@CustomField2"
                        End If
                        If oReceivePaymentSet.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oReceivePaymentSet.CustomField3)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField3=@CustomField3"
                        End If
                        If oReceivePaymentSet.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oReceivePaymentSet.CustomField4)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField4=@CustomField4"
                        End If
                        If oReceivePaymentSet.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oReceivePaymentSet.CustomField5)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField5=@CustomField5"
                        End If
                        If oReceivePaymentSet.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oReceivePaymentSet.CustomField6)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField6=@CustomField6"
                        End If
                        If oReceivePaymentSet.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oReceivePaymentSet.CustomField7)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField7=@CustomField7"
                        End If
                        If oReceivePaymentSet.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oReceivePaymentSet.CustomField8)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField8=@CustomField8"
                        End If
                        If oReceivePaymentSet.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oReceivePaymentSet.CustomField9)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField9=@CustomField9"
                        End If
                        If oReceivePaymentSet.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oReceivePaymentSet.CustomField10)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField10=@CustomField10"
                        End If
                        If oReceivePaymentSet.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oReceivePaymentSet.CustomField11)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField11=@CustomField11"
                        End If
                        If oReceivePaymentSet.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oReceivePaymentSet.CustomField12)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField12=@CustomField12"
                        End If
                        If oReceivePaymentSet.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oReceivePaymentSet.CustomField13)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField13=@CustomField13"
                        End If
                        If oReceivePaymentSet.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oReceivePaymentSet.CustomField14)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField14=@CustomField14"
                        End If
                        If oReceivePaymentSet.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oReceivePaymentSet.CustomField15)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is overwritten with an empty string on every update, whatever it
                        ' held before. The insert path never sets it, so new rows get the column's
                        ' default.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is appended after every optional column, so the SET list is never
                        ' empty. Even when all the fields above are blank, the statement still
                        ' sets LSData.
                        sSQLcmdMySQL = sSQLcmdMySQL & ",LSData=@LSData"
                        ' The Replace removes the comma left when TimeCreated was empty. Example:
                        ' with only TimeModified set, "UPDATE receivepayment Set
                        ' ,TimeModified=@TimeModified,LSData=@LSData" becomes "UPDATE
                        ' receivepayment Set TimeModified=@TimeModified,LSData=@LSData". When
                        ' TimeCreated is present, the pattern is not found and the text stays
                        ' unchanged.
                        sSQLcmdMySQL = sSQLcmdMySQL.Replace("UPDATE receivepayment Set ,", "UPDATE receivepayment Set ")
                        ' UserData follows the same rule as the other columns: an empty value
                        ' leaves the stored value in place on update.
                        If oReceivePaymentSet.UserData <> "" Then
                            ' UserData is added after the Replace. LSData always precedes it, so
                            ' its leading comma is never the first item of the SET list.
                            .Parameters.AddWithValue("@UserData", oReceivePaymentSet.UserData)
                            sSQLcmdMySQL = sSQLcmdMySQL & ",UserData=@UserData"
                        End If
                        ' TxnID is used only to find the row in the WHERE clause and is never part
                        ' of the SET list. Example: with only TimeCreated and TxnID set, the final
                        ' text is "UPDATE receivepayment Set TimeCreated
                        ' =@TimeCreated,LSData=@LSData WHERE TxnID=@TxnID".
                        .Parameters.AddWithValue("@TxnID", If(oReceivePaymentSet.TxnID, ""))
                        ' The WHERE clause is appended last, after every SET item. It must stay
                        ' after the UserData block, or any SET item appended later would follow
                        ' the WHERE.
                        sSQLcmdMySQL = sSQLcmdMySQL & " WHERE TxnID=@TxnID"
                        ' The update runs on the same oConnMySQL as the count query that chose the
                        ' update path for this TxnID.
                        .Connection = oConnMySQL
                        ' CommandType.Text makes the driver send CommandText as an SQL statement
                        ' rather than as a stored procedure name.
                        .CommandType = CommandType.Text
                        ' The text is assigned only once every column has been considered. Its
                        ' placeholders are matched to the parameters added above by name, not by
                        ' position.
                        .CommandText = sSQLcmdMySQL
                    End With
                    ' The number of affected rows is ignored, so gRowsUpdated counts UPDATE
                    ' statements run, not rows actually changed.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' This is reached only after ExecuteNonQuery returns. A payment that fails in
                    ' the Catch is not counted as updated.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else 'Insert
                    ' Both lists are cleared for each payment, because they are declared outside
                    ' the loop and would otherwise carry the previous payment's columns.
                    sSQLFields = ""
                    ' sSQLFields and sCounter must grow in step. If one block adds to one list but
                    ' not the other, the INSERT has different numbers of columns and values, and
                    ' MySQL rejects the statement.
                    sCounter = ""
                    ' The opening parenthesis is part of this prefix. The closing one and the
                    ' VALUES list are added in a single step after the last column.
                    sSQLcmdMySQL = "INSERT INTO receivepayment ( "
                    ' The insert uses a separate command object. The count command created earlier
                    ' in this iteration, if any, has already been released.
                    commandMySQL = New MySqlCommand()
                    '------------------------------------------------------------------
                    '       Fill up the MySQL sql string for Insert into the receivepayment table
                    '------------------------------------------------------------------
                    With commandMySQL
                        .Parameters.Clear()
                        ' TxnID is appended first and without a leading comma. Every later column
                        ' adds ",Name" to sSQLFields and ",@Name" to sCounter.
                        If oReceivePaymentSet.TxnID <> "" Then
                            ' When TxnID is empty it is left out of the insert entirely. The first
                            ' column added after it then carries a leading comma, which TrimStart
                            ' removes before the statement runs.
                            .Parameters.AddWithValue("@TxnID", oReceivePaymentSet.TxnID)
                            sSQLFields = sSQLFields & "TxnID"
                            ' The placeholder list mirrors sSQLFields exactly: position n in one
                            ' names the value for column n in the other.
                            sCounter = sCounter & "@TxnID"
                        End If
                        ' As with update, empty values are left out of the INSERT, so those
                        ' columns take their table defaults.
                        If oReceivePaymentSet.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oReceivePaymentSet.TimeCreated))
                            ' Example: with TxnID and TimeCreated set, sSQLFields reads
                            ' "TxnID,TimeCreated" and sCounter reads "@TxnID,@TimeCreated".
                            sSQLFields = sSQLFields & ",TimeCreated"
                            sCounter = sCounter & ",@TimeCreated"
                        End If
                        If oReceivePaymentSet.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oReceivePaymentSet.TimeModified))
                            sSQLFields = sSQLFields & ",TimeModified"
                            sCounter = sCounter & ",@TimeModified"
                        End If
                        If oReceivePaymentSet.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oReceivePaymentSet.EditSequence)
                            sSQLFields = sSQLFields & ",EditSequence"
                            sCounter = sCounter & ",@EditSequence"
                        End If
                        ' TxnNumber uses Integer.Parse as in the update path, so a value that
                        ' fails an update also fails an insert.
                        If oReceivePaymentSet.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oReceivePaymentSet.TxnNumber))
                            sSQLFields = sSQLFields & ",TxnNumber"
                            sCounter = sCounter & ",@TxnNumber"
                        End If
                        If oReceivePaymentSet.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oReceivePaymentSet.CustomerRef_ListID)
                            sSQLFields = sSQLFields & ",CustomerRef_ListID"
                            sCounter = sCounter & ",@CustomerRef_ListID"
                        End If
                        If oReceivePaymentSet.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oReceivePaymentSet.CustomerRef_FullName)
                            sSQLFields = sSQLFields & ",CustomerRef_FullName"
                            sCounter = sCounter & ",@CustomerRef_FullName"
                        End If
                        If oReceivePaymentSet.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", oReceivePaymentSet.ARAccountRef_ListID)
                            sSQLFields = sSQLFields & ",ARAccountRef_ListID"
                            sCounter = sCounter & ",@ARAccountRef_ListID"
                        End If
                        If oReceivePaymentSet.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", oReceivePaymentSet.ARAccountRef_FullName)
                            sSQLFields = sSQLFields & ",ARAccountRef_FullName"
                            sCounter = sCounter & ",@ARAccountRef_FullName"
                        End If
                        If oReceivePaymentSet.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oReceivePaymentSet.TxnDate))
                            sSQLFields = sSQLFields & ",TxnDate"
                            sCounter = sCounter & ",@TxnDate"
                        End If
                        If oReceivePaymentSet.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oReceivePaymentSet.RefNumber)
                            sSQLFields = sSQLFields & ",RefNumber"
                            sCounter = sCounter & ",@RefNumber"
                        End If
                        If oReceivePaymentSet.TotalAmount <> "" Then
                            ' Amounts on insert use the same invariant-culture Decimal parse as on
                            ' update, so "0.5" becomes 0.5 on either path.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oReceivePaymentSet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",TotalAmount"
                            sCounter = sCounter & ",@TotalAmount"
                        End If
                        If oReceivePaymentSet.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oReceivePaymentSet.CurrencyRef_ListID)
                            sSQLFields = sSQLFields & ",CurrencyRef_ListID"
                            sCounter = sCounter & ",@CurrencyRef_ListID"
                        End If
                        If oReceivePaymentSet.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oReceivePaymentSet.CurrencyRef_FullName)
                            sSQLFields = sSQLFields & ",CurrencyRef_FullName"
                            sCounter = sCounter & ",@CurrencyRef_FullName"
                        End If
                        If oReceivePaymentSet.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oReceivePaymentSet.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",ExchangeRate"
                            sCounter = sCounter & ",@ExchangeRate"
                        End If
                        If oReceivePaymentSet.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oReceivePaymentSet.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",TotalAmountInHomeCurrency"
                            sCounter = sCounter & ",@TotalAmountInHomeCurrency"
                        End If
                        If oReceivePaymentSet.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", oReceivePaymentSet.PaymentMethodRef_ListID)
                            sSQLFields = sSQLFields & ",PaymentMethodRef_ListID"
                            sCounter = sCounter & ",@PaymentMethodRef_ListID"
                        End If
                        If oReceivePaymentSet.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", oReceivePaymentSet.PaymentMethodRef_FullName)
                            sSQLFields = sSQLFields & ",PaymentMethodRef_FullName"
                            sCounter = sCounter & ",@PaymentMethodRef_FullName"
                        End If
                        If oReceivePaymentSet.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", oReceivePaymentSet.Memo)
                            sSQLFields = sSQLFields & ",Memo"
                            sCounter = sCounter & ",@Memo"
                        End If
                        If oReceivePaymentSet.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", oReceivePaymentSet.DepositToAccountRef_ListID)
                            sSQLFields = sSQLFields & ",DepositToAccountRef_ListID"
                            sCounter = sCounter & ",@DepositToAccountRef_ListID"
                        End If
                        If oReceivePaymentSet.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", oReceivePaymentSet.DepositToAccountRef_FullName)
                            sSQLFields = sSQLFields & ",DepositToAccountRef_FullName"
                            sCounter = sCounter & ",@DepositToAccountRef_FullName"
                        End If
                        If oReceivePaymentSet.UnusedPayment <> "" Then
                            .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(oReceivePaymentSet.UnusedPayment, Globalization.CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",UnusedPayment"
                            sCounter = sCounter & ",@UnusedPayment"
                        End If
                        If oReceivePaymentSet.UnusedCredits <> "" Then
                            .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(oReceivePaymentSet.UnusedCredits, Globalization.CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",UnusedCredits"
                            sCounter = sCounter & ",@UnusedCredits"
                        End If
                        ' The card columns on insert mirror those on update one for one, with the
                        ' same parse rules for the expiration month and year.
                        If oReceivePaymentSet.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", oReceivePaymentSet.CCTII_CreditCardNumber)
                            sSQLFields = sSQLFields & ",CCTII_CreditCardNumber"
                            sCounter = sCounter & ",@CCTII_CreditCardNumber"
                        End If
                        If oReceivePaymentSet.CCTII_ExpirationMonth <> "" Then
                            ' Example: an expiration month of "12" is written as 12, and " 7" with
                            ' a leading space is accepted by Integer.Parse and written as 7.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(oReceivePaymentSet.CCTII_ExpirationMonth))
                            sSQLFields = sSQLFields & ",CCTII_ExpirationMonth"
                            sCounter = sCounter & ",@CCTII_ExpirationMonth"
                        End If
                        If oReceivePaymentSet.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(oReceivePaymentSet.CCTII_ExpirationYear))
                            sSQLFields = sSQLFields & ",CCTII_ExpirationYear"
                            sCounter = sCounter & ",@CCTII_ExpirationYear"
                        End If
                        If oReceivePaymentSet.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", oReceivePaymentSet.CCTII_NameOnCard)
                            sSQLFields = sSQLFields & ",CCTII_NameOnCard"
                            sCounter = sCounter & ",@CCTII_NameOnCard"
                        End If
                        If oReceivePaymentSet.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", oReceivePaymentSet.CCTII_CreditCardAddress)
                            sSQLFields = sSQLFields & ",CCTII_CreditCardAddress"
                            sCounter = sCounter & ",@CCTII_CreditCardAddress"
                        End If
                        If oReceivePaymentSet.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oReceivePaymentSet.CCTII_CreditCardPostalCode)
                            sSQLFields = sSQLFields & ",CCTII_CreditCardPostalCode"
                            sCounter = sCounter & ",@CCTII_CreditCardPostalCode"
                        End If
                        If oReceivePaymentSet.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", oReceivePaymentSet.CCTII_CommercialCardCode)
                            sSQLFields = sSQLFields & ",CCTII_CommercialCardCode"
                            sCounter = sCounter & ",@CCTII_CommercialCardCode"
                        End If
                        If oReceivePaymentSet.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", oReceivePaymentSet.CCTII_TransactionMode)
                            sSQLFields = sSQLFields & ",CCTII_TransactionMode"
                            sCounter = sCounter & ",@CCTII_TransactionMode"
                        End If
                        If oReceivePaymentSet.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oReceivePaymentSet.CCTII_CreditCardTxnType)
                            sSQLFields = sSQLFields & ",CCTII_CreditCardTxnType"
                            sCounter = sCounter & ",@CCTII_CreditCardTxnType"
                        End If
                        If oReceivePaymentSet.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(oReceivePaymentSet.CCTRI_ResultCode))
                            sSQLFields = sSQLFields & ",CCTRI_ResultCode"
                            sCounter = sCounter & ",@CCTRI_ResultCode"
                        End If
                        If oReceivePaymentSet.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", oReceivePaymentSet.CCTRI_ResultMessage)
                            sSQLFields = sSQLFields & ",CCTRI_ResultMessage"
                            sCounter = sCounter & ",@CCTRI_ResultMessage"
                        End If
                        If oReceivePaymentSet.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oReceivePaymentSet.CCTRI_CreditCardTransID)
                            sSQLFields = sSQLFields & ",CCTRI_CreditCardTransID"
                            sCounter = sCounter & ",@CCTRI_CreditCardTransID"
                        End If
                        If oReceivePaymentSet.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oReceivePaymentSet.CCTRI_MerchantAccountNumber)
                            sSQLFields = sSQLFields & ",CCTRI_MerchantAccountNumber"
                            sCounter = sCounter & ",@CCTRI_MerchantAccountNumber"
                        End If
                        If oReceivePaymentSet.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oReceivePaymentSet.CCTRI_AuthorizationCode)
                            sSQLFields = sSQLFields & ",CCTRI_AuthorizationCode"
                            sCounter = sCounter & ",@CCTRI_AuthorizationCode"
                        End If
                        If oReceivePaymentSet.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", oReceivePaymentSet.CCTRI_AVSStreet)
                            sSQLFields = sSQLFields & ",CCTRI_AVSStreet"
                            sCounter = sCounter & ",@CCTRI_AVSStreet"
                        End If
                        If oReceivePaymentSet.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", oReceivePaymentSet.CCTRI_AVSZip)
                            sSQLFields = sSQLFields & ",CCTRI_AVSZip"
                            sCounter = sCounter & ",@CCTRI_AVSZip"
                        End If
                        If oReceivePaymentSet.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oReceivePaymentSet.CCTRI_CardSecurityCodeMatch)
                            sSQLFields = sSQLFields & ",CCTRI_CardSecurityCodeMatch"
                            sCounter = sCounter & ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If oReceivePaymentSet.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", oReceivePaymentSet.CCTRI_ReconBatchID)
                            sSQLFields = sSQLFields & ",CCTRI_ReconBatchID"
                            sCounter = sCounter & ",@CCTRI_ReconBatchID"
                        End If
                        If oReceivePaymentSet.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(oReceivePaymentSet.CCTRI_PaymentGroupingCode))
                            sSQLFields = sSQLFields & ",CCTRI_PaymentGroupingCode"
                            sCounter = sCounter & ",@CCTRI_PaymentGroupingCode"
                        End If
                        If oReceivePaymentSet.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", oReceivePaymentSet.CCTRI_PaymentStatus)
                            sSQLFields = sSQLFields & ",CCTRI_PaymentStatus"
                            sCounter = sCounter & ",@CCTRI_PaymentStatus"
                        End If
                        If oReceivePaymentSet.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oReceivePaymentSet.CCTRI_TxnAuthorizationTime))
                            sSQLFields = sSQLFields & ",CCTRI_TxnAuthorizationTime"
                            sCounter = sCounter & ",@CCTRI_TxnAuthorizationTime"
                        End If
                        ' The authorization stamp is parsed with Integer.Parse on insert as well,
                        ' so the Int32 range limit applies to new rows too.
                        If oReceivePaymentSet.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(oReceivePaymentSet.CCTRI_TxnAuthorizationStamp))
                            sSQLFields = sSQLFields & ",CCTRI_TxnAuthorizationStamp"
                            sCounter = sCounter & ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If oReceivePaymentSet.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", oReceivePaymentSet.CCTRI_ClientTransID)
                            sSQLFields = sSQLFields & ",CCTRI_ClientTransID"
                            sCounter = sCounter & ",@CCTRI_ClientTransID"
                        End If
                        If oReceivePaymentSet.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oReceivePaymentSet.ExternalGUID)
                            sSQLFields = sSQLFields & ",ExternalGUID"
                            sCounter = sCounter & ",@ExternalGUID"
                        End If
                        ' Empty custom fields are left out of the insert, so a new row gets the
                        ' column default for every custom field not supplied.
                        If oReceivePaymentSet.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oReceivePaymentSet.CustomField1)
                            sSQLFields = sSQLFields & ",CustomField1"
                            sCounter = sCounter & ",@CustomField1"
                        End If
                        If oReceivePaymentSet.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oReceivePaymentSet.CustomField2)
                            sSQLFields = sSQLFields & ",CustomField2"
                            sCounter = sCounter & ",@CustomField2"
                        End If
                        If oReceivePaymentSet.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oReceivePaymentSet.CustomField3)
                            sSQLFields = sSQLFields & ",CustomField3"
                            sCounter = sCounter & ",@CustomField3"
                        End If
                        If oReceivePaymentSet.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oReceivePaymentSet.CustomField4)
                            sSQLFields = sSQLFields & ",CustomField4"
                            sCounter = sCounter & ",@CustomField4"
                        End If
                        If oReceivePaymentSet.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oReceivePaymentSet.CustomField5)
                            sSQLFields = sSQLFields & ",CustomField5"
                            sCounter = sCounter & ",@CustomField5"
                        End If
                        If oReceivePaymentSet.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oReceivePaymentSet.CustomField6)
                            sSQLFields = sSQLFields & ",CustomField6"
                            sCounter = sCounter & ",@CustomField6"
                        End If
                        If oReceivePaymentSet.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oReceivePaymentSet.CustomField7)
                            sSQLFields = sSQLFields & ",CustomField7"
                            sCounter = sCounter & ",@CustomField7"
                        End If
                        If oReceivePaymentSet.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oReceivePaymentSet.CustomField8)
                            sSQLFields = sSQLFields & ",CustomField8"
                            sCounter = sCounter & ",@CustomField8"
                        End If
                        If oReceivePaymentSet.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oReceivePaymentSet.CustomField9)
                            sSQLFields = sSQLFields & ",CustomField9"
                            sCounter = sCounter & ",@CustomField9"
                        End If
                        If oReceivePaymentSet.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oReceivePaymentSet.CustomField10)
                            sSQLFields = sSQLFields & ",CustomField10"
                            sCounter = sCounter & ",@CustomField10"
                        End If
                        If oReceivePaymentSet.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oReceivePaymentSet.CustomField11)
                            sSQLFields = sSQLFields & ",CustomField11"
                            sCounter = sCounter & ",@CustomField11"
                        End If
                        If oReceivePaymentSet.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oReceivePaymentSet.CustomField12)
                            sSQLFields = sSQLFields & ",CustomField12"
                            sCounter = sCounter & ",@CustomField12"
                        End If
                        If oReceivePaymentSet.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oReceivePaymentSet.CustomField13)
                            sSQLFields = sSQLFields & ",CustomField13"
                            sCounter = sCounter & ",@CustomField13"
                        End If
                        If oReceivePaymentSet.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oReceivePaymentSet.CustomField14)
                            sSQLFields = sSQLFields & ",CustomField14"
                            sCounter = sCounter & ",@CustomField14"
                        End If
                        If oReceivePaymentSet.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oReceivePaymentSet.CustomField15)
                            sSQLFields = sSQLFields & ",CustomField15"
                            sCounter = sCounter & ",@CustomField15"
                        End If
                        ' UserData is the last column. Unlike the update path, there is no LSData
                        ' column in the insert.
                        If oReceivePaymentSet.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oReceivePaymentSet.UserData)
                            sSQLFields = sSQLFields & ",UserData"
                            sCounter = sCounter & ",@UserData"
                        End If
                        ' Example: with only TxnID, TxnDate and Memo set, this builds "INSERT INTO
                        ' receivepayment ( TxnID,TxnDate,Memo ) VALUES ( @TxnID,@TxnDate,@Memo )".
                        sSQLcmdMySQL = sSQLcmdMySQL & sSQLFields.TrimStart(","c) & " ) VALUES ( " & sCounter.TrimStart(","c) & " )"
                        ' The insert runs on the same shared connection as the count query that
                        ' chose the insert path.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' Example: with TxnID empty and only Memo set, sSQLFields is ",Memo" and
                        ' sCounter is ",@Memo". After TrimStart, the text is "INSERT INTO
                        ' receivepayment ( Memo ) VALUES ( @Memo )".
                        .CommandText = sSQLcmdMySQL
                    End With
                    ' The return value of ExecuteNonQuery, the number of rows inserted, is not
                    ' read.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' This is reached only after the insert succeeds. A duplicate-key or other
                    ' database error goes to the Catch without being counted.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                ' commandMySQL holds the command created last. That is the count command if the
                ' existence check failed, the update or insert command if building or running it
                ' failed, or a command from an earlier payment if the failure came before any
                ' command was made for this one.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The log line holds the TxnID and whatever statement text had been built when the
                ' error was raised. If a value failed to parse partway through, that text is only
                ' partly built.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oReceivePaymentSet.TxnID & ". " & sSQLcmdMySQL & " " & ex.Message, gMyName, False)
                ' NewError gets TableNameQB and an empty key, so the recorded error names the
                ' table and step but not the payment. The TxnID appears only in the log line
                ' above.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                ' One failing payment does not stop the run. The loop moves on to the next
                ' payment, and its earlier work is kept, because no transaction wraps these
                ' statements.
                Continue For
            End Try
        Next
        ' The sub-table pass starts only after every payment has gone through the first loop. It
        ' walks the same list again, including payments whose main row failed above.
        If gSupportSubTablesPopulate = True Then
            ' This second loop reuses sSQLFields, sCounter, sSQLcmdMySQL and commandMySQL from the
            ' first. Each is reset or replaced before use in every insert below.
            For Each oReceivePaymentSet As ReceivePayment In _receivePaymentList
                ' Payments with no applied-to entries only have their stored applied-to rows
                ' deleted, in the Else branch below.
                If oReceivePaymentSet.appliedToTxnRetList.Count > 0 Then
                    ' This Try covers the whole child set of one payment, from the delete through
                    ' every applied-to and linked insert. It ends in COMMIT or, from the Catch, in
                    ' a rollback.
                    Try
                        ' Here cancellation is checked once per payment, not once per applied-to
                        ' or linked row.
                        If gCancel = True Then
                            ' START TRANSACTION has not yet been issued for this payment when this
                            ' check runs. Every earlier payment in this pass has already reached
                            ' COMMIT or the rollback call in the Catch.
                            RaiseEvent CancelEvent()
                            ' Exit Sub ends both loops. Payments later in the list get no
                            ' sub-table rows written and keep whatever child rows they already
                            ' had.
                            Exit Sub
                        End If
                        ' This is called with the payment's TxnID before any applied-to rows for
                        ' it are inserted. The linked-transaction call further down uses the
                        ' applied-to TxnID instead. The delete and the inserts of this payment's
                        ' child rows run in one transaction.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("appliedtotxnret", oReceivePaymentSet.TxnID)
                        ' The status is raised once per payment, before its applied-to rows, so
                        ' with many payments the same text repeats once for each.
                        RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                        ' Progress in this pass restarts at 1 for each payment and runs up to that
                        ' payment's own applied-to count, not the overall record total.
                        Dim index As Int64 = 0
                        ' count is taken once before the loop. The list is not changed inside the
                        ' loop, so count matches the number of RecordEvent calls made below.
                        Dim count As Int64 = oReceivePaymentSet.appliedToTxnRetList.Count
                        ' Applied-to entries are inserted in list order. A failure partway through
                        ' leaves the earlier entries of this payment inserted until the rollback
                        ' call in the Catch.
                        For Each oAppliedTo As AppliedToTxnRet In oReceivePaymentSet.appliedToTxnRetList
                            ' index starts at 0 and is incremented before the event, so the first
                            ' entry reports 1 of count. Example: two entries give RecordEvent(1,
                            ' 2) and then RecordEvent(2, 2).
                            index += 1
                            ' The counters are narrowed to Int32 for the event. Count is already
                            ' an Int32 on a List, so the narrowing cannot overflow.
                            RaiseEvent RecordEvent(CInt(index), CInt(count))
                            ' Resetting these lists gives each applied-to row its own columns and
                            ' placeholders. Without the reset, the second row's statement would
                            ' repeat the first row's columns.
                            sSQLFields = ""
                            sCounter = ""
                            sSQLcmdMySQL = "INSERT INTO appliedtotxnret ( "
                            ' A fresh command is made for each applied-to row, so parameters from
                            ' the previous row or from the main-row pass never carry into this
                            ' statement.
                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()
                                ' Applied-to inserts use the same column and placeholder pairing
                                ' as the main insert: TxnID first with no comma, and a leading
                                ' comma on every later field.
                                If oAppliedTo.TxnID <> "" Then
                                    ' This TxnID is the applied-to entry's own value. The
                                    ' linked-transaction step below uses it rather than the
                                    ' payment's TxnID.
                                    .Parameters.AddWithValue("@TxnID", oAppliedTo.TxnID)
                                    sSQLFields = sSQLFields & "TxnID"
                                    sCounter = sCounter & "@TxnID"
                                End If
                                If oAppliedTo.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", oAppliedTo.TxnType)
                                    sSQLFields = sSQLFields & ",TxnType"
                                    sCounter = sCounter & ",@TxnType"
                                End If
                                If oAppliedTo.TxnDate <> "" Then
                                    ' Applied-to dates use the current-culture Convert.ToDateTime.
                                    ' A TxnDate that cannot be parsed sends this payment's whole
                                    ' child set to the Catch and its rollback.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oAppliedTo.TxnDate))
                                    sSQLFields = sSQLFields & ",TxnDate"
                                    sCounter = sCounter & ",@TxnDate"
                                End If
                                If oAppliedTo.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", oAppliedTo.RefNumber)
                                    sSQLFields = sSQLFields & ",RefNumber"
                                    sCounter = sCounter & ",@RefNumber"
                                End If
                                If oAppliedTo.BalanceRemaining <> "" Then
                                    ' Each amount field goes through Convert.ToDecimal. A value
                                    ' that cannot be parsed ends this payment's sub-table work in
                                    ' the Catch below.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(oAppliedTo.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",BalanceRemaining"
                                    sCounter = sCounter & ",@BalanceRemaining"
                                End If
                                If oAppliedTo.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(oAppliedTo.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",CreditRemaining"
                                    sCounter = sCounter & ",@CreditRemaining"
                                End If
                                If oAppliedTo.CreditRemainingInHomeCurrency <> "" Then
                                    ' CreditRemainingInHomeCurrency and RefundAmountInHomeCurrency
                                    ' are each parsed on their own. Neither is derived from the
                                    ' other amounts here.
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(oAppliedTo.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",CreditRemainingInHomeCurrency"
                                    sCounter = sCounter & ",@CreditRemainingInHomeCurrency"
                                End If
                                If oAppliedTo.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(oAppliedTo.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",RefundAmountInHomeCurrency"
                                    sCounter = sCounter & ",@RefundAmountInHomeCurrency"
                                End If
                                ' Amount and DiscountAmount are parsed with the invariant culture,
                                ' so "100.00" becomes 100.00 on any machine.
                                If oAppliedTo.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oAppliedTo.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",Amount"
                                    sCounter = sCounter & ",@Amount"
                                End If
                                If oAppliedTo.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(oAppliedTo.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",DiscountAmount"
                                    sCounter = sCounter & ",@DiscountAmount"
                                End If
                                ' The discount account and class references, like the payment's
                                ' own references, keep ListID and FullName in separate columns,
                                ' and each is omitted when empty.
                                If oAppliedTo.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", oAppliedTo.DiscountAccountRef_ListID)
                                    sSQLFields = sSQLFields & ",DiscountAccountRef_ListID"
                                    sCounter = sCounter & ",@DiscountAccountRef_ListID"
                                End If
                                If oAppliedTo.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", oAppliedTo.DiscountAccountRef_FullName)
                                    sSQLFields = sSQLFields & ",DiscountAccountRef_FullName"
                                    sCounter = sCounter & ",@DiscountAccountRef_FullName"
                                End If
                                If oAppliedTo.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", oAppliedTo.DiscountClassRef_ListID)
                                    sSQLFields = sSQLFields & ",DiscountClassRef_ListID"
                                    sCounter = sCounter & ",@DiscountClassRef_ListID"
                                End If
                                If oAppliedTo.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", oAppliedTo.DiscountClassRef_FullName)
                                    sSQLFields = sSQLFields & ",DiscountClassRef_FullName"
                                    sCounter = sCounter & ",@DiscountClassRef_FullName"
                                End If
                                ' PARENT_IDKEY is written only when the applied-to entry carries
                                ' one. This method never fills it in from the payment.
                                If oAppliedTo.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oAppliedTo.PARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sCounter = sCounter & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number is set, so the column is
                                ' left out. Any other value, including 0, is written, and it is
                                ' passed as its text form.
                                If oAppliedTo.SeqNum <> -1 Then
                                    ' Example: SeqNum 0 is bound as the string "0" and SeqNum 3 as
                                    ' "3". Only -1 drops the column.
                                    .Parameters.AddWithValue("@SeqNum", oAppliedTo.SeqNum.ToString)
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sCounter = sCounter & ",@SeqNum"
                                End If
                                ' Example: with TxnID, TxnType and Amount set, this builds "INSERT
                                ' INTO appliedtotxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' @TxnID,@TxnType,@Amount )".
                                sSQLcmdMySQL = sSQLcmdMySQL & sSQLFields.TrimStart(","c) & " ) VALUES ( " & sCounter.TrimStart(","c) & " )"
                                ' Applied-to inserts run on oConnMySQL between this payment's
                                ' START TRANSACTION and COMMIT calls.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLcmdMySQL
                            End With
                            ' Each applied-to row is inserted before its linked transactions are
                            ' handled, so a failure in the linked rows still leaves this
                            ' applied-to row stored.
                            commandMySQL.ExecuteNonQuery()
                            ' The command is released before the linked rows are handled, since
                            ' commandMySQL is replaced for each linked row.
                            commandMySQL.Dispose()
                            ' This is called once per applied-to entry with that entry's TxnID,
                            ' even when its linkedTxnList is empty.
                            DeleteChildRecordFromDB("linkedtxnret", oAppliedTo.TxnID)
                            ' An empty linkedTxnList inserts nothing here.
                            For Each oLinkedTxn As LinkedTxn In oAppliedTo.linkedTxnList
                                ' These lists are reset for each linked row, for the same reason
                                ' as in the applied-to loop.
                                sSQLFields = ""
                                sCounter = ""
                                sSQLcmdMySQL = "INSERT INTO linkedtxnret ( "
                                commandMySQL = New MySqlCommand()
                                With commandMySQL
                                    .Parameters.Clear()
                                    ' Linked rows use the same pairing as the other inserts: TxnID
                                    ' first, then a leading comma on each later field.
                                    If oLinkedTxn.TxnID <> "" Then
                                        ' A linked row with an empty TxnID is inserted without a
                                        ' TxnID column. The leading comma of its first later field
                                        ' is then removed by TrimStart.
                                        .Parameters.AddWithValue("@TxnID", oLinkedTxn.TxnID)
                                        sSQLFields = sSQLFields & "TxnID"
                                        sCounter = sCounter & "@TxnID"
                                    End If
                                    If oLinkedTxn.TxnType <> "" Then
                                        .Parameters.AddWithValue("@TxnType", oLinkedTxn.TxnType)
                                        sSQLFields = sSQLFields & ",TxnType"
                                        sCounter = sCounter & ",@TxnType"
                                    End If
                                    If oLinkedTxn.TxnDate <> "" Then
                                        ' Linked dates use the same current-culture parsing. One
                                        ' bad date rolls back this payment's whole child set,
                                        ' including applied-to rows already inserted.
                                        .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oLinkedTxn.TxnDate))
                                        sSQLFields = sSQLFields & ",TxnDate"
                                        sCounter = sCounter & ",@TxnDate"
                                    End If
                                    If oLinkedTxn.RefNumber <> "" Then
                                        .Parameters.AddWithValue("@RefNumber", oLinkedTxn.RefNumber)
                                        sSQLFields = sSQLFields & ",RefNumber"
                                        sCounter = sCounter & ",@RefNumber"
                                    End If
                                    If oLinkedTxn.LinkType <> "" Then
                                        .Parameters.AddWithValue("@LinkType", oLinkedTxn.LinkType)
                                        sSQLFields = sSQLFields & ",LinkType"
                                        sCounter = sCounter & ",@LinkType"
                                    End If
                                    ' Amount is the only field of a linked row parsed as Decimal.
                                    ' TxnType, RefNumber and LinkType stay text.
                                    If oLinkedTxn.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                        sSQLFields = sSQLFields & ",Amount"
                                        sCounter = sCounter & ",@Amount"
                                    End If
                                    If oLinkedTxn.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", oLinkedTxn.PARENT_IDKEY)
                                        sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                        sCounter = sCounter & ",@PARENT_IDKEY"
                                    End If
                                    ' The -1 sentinel works here just as it does for the
                                    ' applied-to SeqNum.
                                    If oLinkedTxn.SeqNum <> -1 Then
                                        ' Example: a linked SeqNum of 1 is sent as "1". A linked
                                        ' entry with SeqNum -1 gets no SeqNum column.
                                        .Parameters.AddWithValue("@SeqNum", oLinkedTxn.SeqNum.ToString)
                                        sSQLFields = sSQLFields & ",SeqNum"
                                        sCounter = sCounter & ",@SeqNum"
                                    End If
                                    ' Example: with only TxnID, TxnType and Amount set, this
                                    ' builds "INSERT INTO linkedtxnret ( TxnID,TxnType,Amount )
                                    ' VALUES ( @TxnID,@TxnType,@Amount )".
                                    sSQLcmdMySQL = sSQLcmdMySQL & sSQLFields.TrimStart(","c) & " ) VALUES ( " & sCounter.TrimStart(","c) & " )"
                                    ' Linked rows use the same connection as the applied-to
                                    ' insert, between the same START TRANSACTION and COMMIT calls.
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLcmdMySQL
                                End With
                                ' Each linked row is sent as its own statement. A failure here
                                ' goes to the Catch, which rolls back all of this payment's child
                                ' work, not only this row.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next
                        Next
                        ' COMMIT is reached only after every applied-to row and every linked row
                        ' of this payment has been inserted without an exception.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        ' This releases the most recent command, which may belong to an earlier
                        ' row or payment when the failure came from the delete or the transaction
                        ' calls.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' RollbackMySQLTxn is called before the error is logged and recorded, so
                        ' the log line is written after the rollback request.
                        RollbackMySQLTxn()
                        ' The payment's TxnID is logged even when the failing statement was for
                        ' one of its applied-to or linked rows. sSQLcmdMySQL holds that child
                        ' statement.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oReceivePaymentSet.TxnID & ". " & sSQLcmdMySQL & " " & ex.Message, gMyName, False)
                        ' As in the first loop, the recorded error names the table and step, and
                        ' only the log line above carries the payment's TxnID.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                        ' After a failure, the remaining applied-to and linked rows of this
                        ' payment are skipped, the delete and the rows already inserted for it are
                        ' rolled back, and the pass continues with the next payment.
                        Continue For
                    End Try
                Else
                    ' A payment whose applied-to list is empty still gets this delete, but without
                    ' the transaction, the cancel check or the Try used in the other branch.
                    DeleteChildRecordFromDB("appliedtotxnret", oReceivePaymentSet.TxnID)
                End If
            Next
        End If
    End Sub
End Class
