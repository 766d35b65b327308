Partial Public Class ReceivePayments


#Region "SQLServerPopulate"
    ''' <summary>
    ''' Writes one batch of payments in two passes. The first pass updates or inserts each payment
    ''' row in receivepayment. The second pass, run only when gSupportSubTablesPopulate is True,
    ''' writes each payment's applied transactions and their linked transactions; one payment's
    ''' child rows (the delete of the old ones and the new inserts) are wrapped in a transaction.
    ''' Other statements commit on their own, so a failure or a cancel leaves earlier rows in place.
    ''' oConnSQL must already be open, since the commands run on it directly.
    ''' </summary>
    Private Sub SQLServerPopulate(_receivePaymentList As List(Of ReceivePayment))
        ' strSQL holds whichever statement is being built, in either pass, and both Catch blocks
        ' read it for the log. It must be assigned before any step that can throw, or the log
        ' shows the text of an earlier statement. It is never cleared between the two passes, so a
        ' failure early in the sub-table pass can log the last statement built in the first pass.
        Dim strSQL As String = ""
        Dim strSQLExists As String = ""
        ' strColumns and strValues are the two halves of every INSERT built here: the payment row,
        ' each applied row and each linked row. Every entry after the first starts with a comma.
        ' Only TxnID is appended without one, so when TxnID is empty the lists begin with a stray
        ' comma, and TrimStart removes it when the statement is put together.
        Dim strColumns As String = ""
        Dim strValues As String = ""
        ' count is declared as Object because ExecuteScalar returns a boxed value. The comparison
        ' at 38 works on that Object through late binding. count is declared outside the loop and
        ' is written only by the existence check.
        Dim count As Object = 0

        'EDITS
        For Each oReceivePayment In _receivePaymentList

            ' The Try covers the existence check as well as the write. A failing COUNT query, for
            ' example on a connection that is not open, is logged for that payment, and the loop
            ' still tries each remaining payment. Each of those then fails and is logged the same
            ' way.
            Try
                ' The cancel flag is checked once per payment, before any work on it, so a payment
                ' already being written always finishes. Exit Sub also skips the whole sub-table
                ' pass, and rows written earlier in this call remain.
                If gCancel = True Then
                    ' CancelEvent is raised before returning so listeners learn that the batch
                    ' stopped. gRecordSent has not yet been incremented for the payment that is
                    ' skipped, so the last RecordEvent reported stays at the previous payment.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent is incremented before the write, so it counts attempted payments,
                ' including ones that later fail in the Catch.
                gRecordSent += 1
                ' strSQL is reset here so the error log at 649 never shows the previous payment's
                ' statement. If the existence check fails, the log shows an empty statement.
                strSQL = ""

                ' The same status text is raised once per payment, before the existence check, so
                ' listeners see it even for a payment that then fails.
                RaiseEvent StatusEvent("Sending to database: ReceivePayment")
                ' This method never resets gRecordSent, so across several calls the count carries
                ' on from the previous total. gtotalRecord is only read here, and it must already
                ' hold the expected total for the progress ratio to make sense.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' When none of the three conditions holds, the existence check is skipped and
                ' count keeps its last value. That value is 0 on entry, so the payment is inserted
                ' unless an earlier payment in this same call left count above zero, in which case
                ' it takes the update path. Or does not short-circuit, but all three operands are
                ' plain reads.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' TxnID goes in as a parameter rather than being pasted into the text, so a
                    ' quote inside it is sent as data and does not change the query.
                    strSQLExists = "SELECT COUNT(*) FROM receivepayment WHERE TxnID = @TxnID"
                    commandSQL = New SqlClient.SqlCommand(strSQLExists, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", oReceivePayment.TxnID)
                    ' COUNT(*) always returns a single row, so the result is a number and never
                    ' empty, even when no payment matches.
                    count = commandSQL.ExecuteScalar()
                    ' The check's command is disposed before the write command is created. The
                    ' write therefore starts with its own empty parameter collection, and the
                    ' @TxnID added here cannot collide with the one the write adds.
                    commandSQL.Dispose()
                End If

                ' Any count above zero, including duplicates, takes the update path. Zero leads to
                ' an insert.
                If count > 0 Then
                    ' The prefix "UPDATE receivepayment Set " must stay identical, including case
                    ' and spacing, to the search text in the Replace below. If the two differ, the
                    ' leading comma is not stripped whenever TimeCreated is empty, and SQL Server
                    ' rejects the statement.
                    strSQL = "UPDATE receivepayment Set "

                    ' A new command is created for each write, so the @TxnID parameter from the
                    ' existence check is not carried over. The update adds @TxnID again at 298.
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET assignment written without a leading comma,
                        ' and every later assignment starts with one. Without TimeCreated the
                        ' leading comma is removed once the list is built. Keep it first if columns
                        ' are added or reordered.
                        If Not oReceivePayment.TimeCreated = "" Then
                            ' Convert.ToDateTime and Integer.Parse read the string using the
                            ' current culture, Convert.ToDecimal the invariant culture. A value that cannot be parsed
                            ' throws here, while the command is still being built, so nothing is
                            ' written for this payment. The Catch at 649 then logs the error and
                            ' moves on to the next payment.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oReceivePayment.TimeCreated))
                            ' Each present field adds its parameter and its assignment in the same
                            ' step, so a parameter exists exactly when its name appears in the
                            ' text. Adding a column means adding both lines together, in both
                            ' branches.
                            strSQL = strSQL & "TimeCreated =@TimeCreated"
                        End If
                        ' An empty source value adds neither a parameter nor an assignment, so an
                        ' update never clears a column: the stored value stays as it was. For
                        ' example, if the Memo becomes empty in the source, the old [Memo] remains
                        ' in SQL Server.
                        If Not oReceivePayment.TimeModified = "" Then
                            ' TimeModified is read with the current culture like every date here.
                            ' A string the current culture cannot read throws FormatException, and
                            ' the payment is skipped entirely, not just this column.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oReceivePayment.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If
                        If Not oReceivePayment.EditSequence = "" Then
                            ' Plain string fields are passed through AddWithValue unchanged, so
                            ' their type and length are checked only by SQL Server when the
                            ' statement runs. A value longer than its column fails at execution,
                            ' and the Catch logs the whole payment as failed.
                            .Parameters.AddWithValue("@EditSequence", oReceivePayment.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If
                        ' Integer.Parse also rejects group separators and decimals. For example,
                        ' "1,000" and "12.0" both throw FormatException, while " 42 " with
                        ' surrounding spaces parses as 42.
                        If Not oReceivePayment.TxnNumber = "" Then
                            ' Integer.Parse accepts only values that fit in 32 bits. For example,
                            ' "2147483648" throws an OverflowException, and this record is logged
                            ' and skipped. The same applies to every Integer.Parse in both
                            ' branches and to the card expiration, result code, grouping code and
                            ' authorization stamp fields.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oReceivePayment.TxnNumber))
                            strSQL = strSQL & ",TxnNumber=@TxnNumber"
                        End If
                        ' The ListID and FullName of each reference pair are tested separately. An
                        ' update can therefore change a FullName while leaving the stored ListID
                        ' as it was, whenever the incoming ListID is empty, and an insert can
                        ' store one half of a pair without the other.
                        If Not oReceivePayment.CustomerRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oReceivePayment.CustomerRef_ListID)
                            strSQL = strSQL & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If Not oReceivePayment.CustomerRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oReceivePayment.CustomerRef_FullName)
                            strSQL = strSQL & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If Not oReceivePayment.ARAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", oReceivePayment.ARAccountRef_ListID)
                            strSQL = strSQL & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If
                        If Not oReceivePayment.ARAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", oReceivePayment.ARAccountRef_FullName)
                            strSQL = strSQL & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If
                        ' The empty test compares only with "". A value of blank spaces gets past
                        ' it and Convert.ToDateTime throws FormatException. In Visual Basic a
                        ' Nothing string compares equal to "", so a Nothing field is skipped
                        ' exactly like an empty one.
                        If Not oReceivePayment.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oReceivePayment.TxnDate))
                            strSQL = strSQL & ",TxnDate=@TxnDate"
                        End If
                        If Not oReceivePayment.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", oReceivePayment.RefNumber)
                            strSQL = strSQL & ",RefNumber=@RefNumber"
                        End If
                        If Not oReceivePayment.TotalAmount = "" Then
                            ' Decimal fields are parsed with the invariant culture. For example,
                            ' "12.50" becomes 12.50 whatever the machine's regional settings.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oReceivePayment.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",TotalAmount=@TotalAmount"
                        End If
                        If Not oReceivePayment.CurrencyRef_ListID = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oReceivePayment.CurrencyRef_ListID)
                            strSQL = strSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If Not oReceivePayment.CurrencyRef_FullName = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oReceivePayment.CurrencyRef_FullName)
                            strSQL = strSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' Convert.ToDecimal with the invariant culture accepts a comma as a
                        ' thousands separator anywhere in the integer part. For example,
                        ' "1,234.50" becomes 1234.50, but "12,50" becomes 1250 rather than twelve
                        ' and a half.
                        If Not oReceivePayment.ExchangeRate = "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oReceivePayment.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",ExchangeRate=@ExchangeRate"
                        End If
                        If Not oReceivePayment.TotalAmountInHomeCurrency = "" Then
                            ' TotalAmount, ExchangeRate and TotalAmountInHomeCurrency are each
                            ' stored as received. None of them is computed from the others here,
                            ' so a row keeps whatever combination the source sent.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oReceivePayment.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If Not oReceivePayment.PaymentMethodRef_ListID = "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", oReceivePayment.PaymentMethodRef_ListID)
                            strSQL = strSQL & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If
                        If Not oReceivePayment.PaymentMethodRef_FullName = "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", oReceivePayment.PaymentMethodRef_FullName)
                            strSQL = strSQL & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If
                        If Not oReceivePayment.Memo = "" Then
                            ' The parameter name here differs from the column name. The column is
                            ' bracket-quoted. The INSERT branch at 411 uses the same pair, so
                            ' change both together.
                            .Parameters.AddWithValue("@FooMemo", oReceivePayment.Memo)
                            strSQL = strSQL & ",[Memo]=@FooMemo"
                        End If
                        If Not oReceivePayment.DepositToAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", oReceivePayment.DepositToAccountRef_ListID)
                            strSQL = strSQL & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If
                        If Not oReceivePayment.DepositToAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", oReceivePayment.DepositToAccountRef_FullName)
                            strSQL = strSQL & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If
                        If Not oReceivePayment.UnusedPayment = "" Then
                            ' Negative amounts are accepted, because a leading sign is allowed:
                            ' "-5.00" is stored as -5.00. A value written in parentheses, such as
                            ' "(5.00)", throws FormatException and the payment is skipped.
                            .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(oReceivePayment.UnusedPayment, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",UnusedPayment=@UnusedPayment"
                        End If
                        If Not oReceivePayment.UnusedCredits = "" Then
                            .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(oReceivePayment.UnusedCredits, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",UnusedCredits=@UnusedCredits"
                        End If
                        If Not oReceivePayment.CCTII_CreditCardNumber = "" Then
                            ' The card fields follow the same empty-skip rule as the rest. An
                            ' update that receives only some of them leaves the other stored card
                            ' columns unchanged, so a row can hold card values taken from
                            ' different source records.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", oReceivePayment.CCTII_CreditCardNumber)
                            strSQL = strSQL & ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        If Not oReceivePayment.CCTII_ExpirationMonth = "" Then
                            ' Expiration month and year are stored as integers. Leading zeros are
                            ' therefore lost: "07" is written as 7. A value such as "7/26" throws
                            ' FormatException.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(oReceivePayment.CCTII_ExpirationMonth))
                            strSQL = strSQL & ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        If Not oReceivePayment.CCTII_ExpirationYear = "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(oReceivePayment.CCTII_ExpirationYear))
                            strSQL = strSQL & ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If Not oReceivePayment.CCTII_NameOnCard = "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", oReceivePayment.CCTII_NameOnCard)
                            strSQL = strSQL & ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If Not oReceivePayment.CCTII_CreditCardAddress = "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", oReceivePayment.CCTII_CreditCardAddress)
                            strSQL = strSQL & ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If Not oReceivePayment.CCTII_CreditCardPostalCode = "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oReceivePayment.CCTII_CreditCardPostalCode)
                            strSQL = strSQL & ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If Not oReceivePayment.CCTII_CommercialCardCode = "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", oReceivePayment.CCTII_CommercialCardCode)
                            strSQL = strSQL & ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If Not oReceivePayment.CCTII_TransactionMode = "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", oReceivePayment.CCTII_TransactionMode)
                            strSQL = strSQL & ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If Not oReceivePayment.CCTII_CreditCardTxnType = "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oReceivePayment.CCTII_CreditCardTxnType)
                            strSQL = strSQL & ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        If Not oReceivePayment.CCTRI_ResultCode = "" Then
                            ' Result code, grouping code and authorization stamp go through
                            ' Integer.Parse with the current culture. A leading minus sign is
                            ' accepted, so "-1" is stored as -1.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(oReceivePayment.CCTRI_ResultCode))
                            strSQL = strSQL & ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If Not oReceivePayment.CCTRI_ResultMessage = "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", oReceivePayment.CCTRI_ResultMessage)
                            strSQL = strSQL & ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If Not oReceivePayment.CCTRI_CreditCardTransID = "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oReceivePayment.CCTRI_CreditCardTransID)
                            strSQL = strSQL & ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If Not oReceivePayment.CCTRI_MerchantAccountNumber = "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oReceivePayment.CCTRI_MerchantAccountNumber)
                            strSQL = strSQL & ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If Not oReceivePayment.CCTRI_AuthorizationCode = "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oReceivePayment.CCTRI_AuthorizationCode)
                            strSQL = strSQL & ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If Not oReceivePayment.CCTRI_AVSStreet = "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", oReceivePayment.CCTRI_AVSStreet)
                            strSQL = strSQL & ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If Not oReceivePayment.CCTRI_AVSZip = "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", oReceivePayment.CCTRI_AVSZip)
                            strSQL = strSQL & ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If Not oReceivePayment.CCTRI_CardSecurityCodeMatch = "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oReceivePayment.CCTRI_CardSecurityCodeMatch)
                            strSQL = strSQL & ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If Not oReceivePayment.CCTRI_ReconBatchID = "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", oReceivePayment.CCTRI_ReconBatchID)
                            strSQL = strSQL & ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        If Not oReceivePayment.CCTRI_PaymentGroupingCode = "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(oReceivePayment.CCTRI_PaymentGroupingCode))
                            strSQL = strSQL & ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If Not oReceivePayment.CCTRI_PaymentStatus = "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", oReceivePayment.CCTRI_PaymentStatus)
                            strSQL = strSQL & ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        If Not oReceivePayment.CCTRI_TxnAuthorizationTime = "" Then
                            ' The authorization time is parsed like the other dates, with the
                            ' current culture and no fixed format, so the same string can be read
                            ' differently on machines with different regional settings.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oReceivePayment.CCTRI_TxnAuthorizationTime))
                            strSQL = strSQL & ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If Not oReceivePayment.CCTRI_TxnAuthorizationStamp = "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(oReceivePayment.CCTRI_TxnAuthorizationStamp))
                            strSQL = strSQL & ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If Not oReceivePayment.CCTRI_ClientTransID = "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", oReceivePayment.CCTRI_ClientTransID)
                            strSQL = strSQL & ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        If Not oReceivePayment.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oReceivePayment.ExternalGUID)
                            strSQL = strSQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        If Not oReceivePayment.CustomField1 = "" Then
                            ' All fifteen custom fields are plain strings, each skipped when
                            ' empty. None of them, and not UserData either, depends on
                            ' gSupportUserDataField, which only takes part in deciding whether the
                            ' existence check runs.
                            .Parameters.AddWithValue("@CustomField1", oReceivePayment.CustomField1)
                            strSQL = strSQL & ",CustomField1=@CustomField1"
                        End If
                        If Not oReceivePayment.CustomField2 = "" Then
                            .Parameters.AddWithValue("@CustomField2", oReceivePayment.CustomField2)
                            strSQL = strSQL & ",CustomField2=@CustomField2"
                        End If
                        If Not oReceivePayment.CustomField3 = "" Then
                            .Parameters.AddWithValue("@CustomField3", oReceivePayment.CustomField3)
                            strSQL = strSQL & ",CustomField3=@CustomField3"
                        End If
                        If Not oReceivePayment.CustomField4 = "" Then
                            .Parameters.AddWithValue("@CustomField4", oReceivePayment.CustomField4)
                            strSQL = strSQL & ",CustomField4=@CustomField4"
                        End If
                        If Not oReceivePayment.CustomField5 = "" Then
                            .Parameters.AddWithValue("@CustomField5", oReceivePayment.CustomField5)
                            strSQL = strSQL & ",CustomField5=@CustomField5"
                        End If
                        If Not oReceivePayment.CustomField6 = "" Then
                            .Parameters.AddWithValue("@CustomField6", oReceivePayment.CustomField6)
                            strSQL = strSQL & ",CustomField6=@CustomField6"
                        End If
                        If Not oReceivePayment.CustomField7 = "" Then
                            .Parameters.AddWithValue("@CustomField7", oReceivePayment.CustomField7)
                            strSQL = strSQL & ",CustomField7=@CustomField7"
                        End If
                        If Not oReceivePayment.CustomField8 = "" Then
                            .Parameters.AddWithValue("@CustomField8", oReceivePayment.CustomField8)
                            strSQL = strSQL & ",CustomField8=@CustomField8"
                        End If
                        If Not oReceivePayment.CustomField9 = "" Then
                            .Parameters.AddWithValue("@CustomField9", oReceivePayment.CustomField9)
                            strSQL = strSQL & ",CustomField9=@CustomField9"
                        End If
                        If Not oReceivePayment.CustomField10 = "" Then
                            .Parameters.AddWithValue("@CustomField10", oReceivePayment.CustomField10)
                            strSQL = strSQL & ",CustomField10=@CustomField10"
                        End If
                        If Not oReceivePayment.CustomField11 = "" Then
                            .Parameters.AddWithValue("@CustomField11", oReceivePayment.CustomField11)
                            strSQL = strSQL & ",CustomField11=@CustomField11"
                        End If
                        If Not oReceivePayment.CustomField12 = "" Then
                            .Parameters.AddWithValue("@CustomField12", oReceivePayment.CustomField12)
                            strSQL = strSQL & ",CustomField12=@CustomField12"
                        End If
                        If Not oReceivePayment.CustomField13 = "" Then
                            .Parameters.AddWithValue("@CustomField13", oReceivePayment.CustomField13)
                            strSQL = strSQL & ",CustomField13=@CustomField13"
                        End If
                        If Not oReceivePayment.CustomField14 = "" Then
                            .Parameters.AddWithValue("@CustomField14", oReceivePayment.CustomField14)
                            strSQL = strSQL & ",CustomField14=@CustomField14"
                        End If
                        If Not oReceivePayment.CustomField15 = "" Then
                            .Parameters.AddWithValue("@CustomField15", oReceivePayment.CustomField15)
                            strSQL = strSQL & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is set to an empty string on every update, whatever the record
                        ' holds. The INSERT branch never names LSData, so new rows get the
                        ' column's default instead.
                        .Parameters.AddWithValue("@LSData", "")
                        strSQL = strSQL & ",LSData=@LSData"
                        ' Worked example: with TimeCreated empty and only TimeModified set, the
                        ' text is "UPDATE receivepayment Set
                        ' ,TimeModified=@TimeModified,LSData=@LSData" before this line and "UPDATE
                        ' receivepayment Set TimeModified=@TimeModified,LSData=@LSData" after it.
                        ' Because LSData is always appended first, the SET list is never empty.
                        strSQL = strSQL.Replace("UPDATE receivepayment Set ,", "UPDATE receivepayment Set ")
                        ' UserData is appended after the Replace, so its leading comma is never
                        ' touched. That comma is always correct here because LSData already
                        ' precedes it.
                        If Not oReceivePayment.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", oReceivePayment.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If


                        ' The WHERE clause goes last, after LSData and UserData, so it follows the
                        ' whole SET list. It is the only thing that limits the update to this
                        ' payment. The existence check at 32 matches any number of rows, so if
                        ' several rows share this TxnID, all of them are updated.
                        .Parameters.AddWithValue("@TxnID", If(oReceivePayment.TxnID, ""))
                        strSQL = strSQL & " WHERE TxnID=@TxnID"

                        ' The connection and the text are set only after the whole statement is
                        ' built. The command is never executed half-assembled.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL

                    End With
                    ' If ExecuteNonQuery throws (constraint, type or length errors from SQL
                    ' Server), control goes to the Catch at 649 and the counter at 309 is skipped.
                    commandSQL.ExecuteNonQuery()
                    ' The row count returned by ExecuteNonQuery is discarded. The counter below
                    ' therefore grows by one per successful statement, even if the WHERE clause
                    ' matched no row or several.
                    commandSQL.Dispose()
                    ' gRowsUpdated is incremented only after ExecuteNonQuery returns. A failed
                    ' update is counted in gRecordSent but not here.
                    gRowsUpdated += 1

                Else
                    ' The column and value lists are cleared for each payment because they are
                    ' shared across the loop. Leftover text from the previous insert would
                    ' otherwise corrupt this one.
                    strColumns = ""
                    strValues = ""
                    ' The prefix ends with "( ", so a finished statement reads "( TxnID,... )".
                    ' The closing part is added only after every field has been tested.
                    strSQL = "INSERT INTO receivepayment ( "

                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is added first and is the only column without a leading comma.
                        ' Without TxnID the lists' leading comma is trimmed when the statement is
                        ' put together.
                        If Not oReceivePayment.TxnID = "" Then
                            ' In the insert, an empty or Nothing TxnID simply leaves the column
                            ' out. The row then gets the column's default, whereas the update
                            ' branch would have compared against "".
                            .Parameters.AddWithValue("@TxnID", oReceivePayment.TxnID)
                            strColumns = strColumns & "TxnID"
                            strValues = strValues & "@TxnID"
                        End If
                        ' As in the update, an empty field leaves its column out of the INSERT, so
                        ' the row gets the column's default (or NULL) rather than an empty string.
                        If Not oReceivePayment.TimeCreated = "" Then
                            ' Dates, integers and decimals are parsed exactly as in the update
                            ' branch. The same string therefore produces the same stored value
                            ' whether the payment is inserted or updated, and it fails in the same
                            ' way.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oReceivePayment.TimeCreated))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If Not oReceivePayment.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oReceivePayment.TimeModified))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If Not oReceivePayment.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", oReceivePayment.EditSequence)
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If Not oReceivePayment.TxnNumber = "" Then
                            ' A TxnNumber that cannot be parsed throws before anything is sent.
                            ' Nothing is inserted for the payment, and gRowsAdded stays as it was.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oReceivePayment.TxnNumber))
                            strColumns = strColumns & ",TxnNumber"
                            strValues = strValues & ",@TxnNumber"
                        End If
                        If Not oReceivePayment.CustomerRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oReceivePayment.CustomerRef_ListID)
                            strColumns = strColumns & ",CustomerRef_ListID"
                            strValues = strValues & ",@CustomerRef_ListID"
                        End If
                        If Not oReceivePayment.CustomerRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oReceivePayment.CustomerRef_FullName)
                            strColumns = strColumns & ",CustomerRef_FullName"
                            strValues = strValues & ",@CustomerRef_FullName"
                        End If
                        If Not oReceivePayment.ARAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", oReceivePayment.ARAccountRef_ListID)
                            strColumns = strColumns & ",ARAccountRef_ListID"
                            strValues = strValues & ",@ARAccountRef_ListID"
                        End If
                        If Not oReceivePayment.ARAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", oReceivePayment.ARAccountRef_FullName)
                            strColumns = strColumns & ",ARAccountRef_FullName"
                            strValues = strValues & ",@ARAccountRef_FullName"
                        End If
                        If Not oReceivePayment.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oReceivePayment.TxnDate))
                            strColumns = strColumns & ",TxnDate"
                            strValues = strValues & ",@TxnDate"
                        End If
                        If Not oReceivePayment.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", oReceivePayment.RefNumber)
                            strColumns = strColumns & ",RefNumber"
                            strValues = strValues & ",@RefNumber"
                        End If
                        If Not oReceivePayment.TotalAmount = "" Then
                            ' Decimal parsing here uses the same invariant-culture rules as the
                            ' update, including the thousands-separator behaviour. For example,
                            ' "1,234.50" becomes 1234.50.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oReceivePayment.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            strColumns = strColumns & ",TotalAmount"
                            strValues = strValues & ",@TotalAmount"
                        End If
                        If Not oReceivePayment.CurrencyRef_ListID = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oReceivePayment.CurrencyRef_ListID)
                            strColumns = strColumns & ",CurrencyRef_ListID"
                            strValues = strValues & ",@CurrencyRef_ListID"
                        End If
                        If Not oReceivePayment.CurrencyRef_FullName = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oReceivePayment.CurrencyRef_FullName)
                            strColumns = strColumns & ",CurrencyRef_FullName"
                            strValues = strValues & ",@CurrencyRef_FullName"
                        End If
                        If Not oReceivePayment.ExchangeRate = "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oReceivePayment.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strColumns = strColumns & ",ExchangeRate"
                            strValues = strValues & ",@ExchangeRate"
                        End If
                        If Not oReceivePayment.TotalAmountInHomeCurrency = "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oReceivePayment.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strColumns = strColumns & ",TotalAmountInHomeCurrency"
                            strValues = strValues & ",@TotalAmountInHomeCurrency"
                        End If
                        If Not oReceivePayment.PaymentMethodRef_ListID = "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", oReceivePayment.PaymentMethodRef_ListID)
                            strColumns = strColumns & ",PaymentMethodRef_ListID"
                            strValues = strValues & ",@PaymentMethodRef_ListID"
                        End If
                        If Not oReceivePayment.PaymentMethodRef_FullName = "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", oReceivePayment.PaymentMethodRef_FullName)
                            strColumns = strColumns & ",PaymentMethodRef_FullName"
                            strValues = strValues & ",@PaymentMethodRef_FullName"
                        End If
                        If Not oReceivePayment.Memo = "" Then
                            ' The column is bracket-quoted and the parameter is named @FooMemo.
                            ' This pair must match the update branch, or the two branches would
                            ' write different columns for the same field.
                            .Parameters.AddWithValue("@FooMemo", oReceivePayment.Memo)
                            strColumns = strColumns & ",[Memo]"
                            strValues = strValues & ",@FooMemo"
                        End If
                        If Not oReceivePayment.DepositToAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", oReceivePayment.DepositToAccountRef_ListID)
                            strColumns = strColumns & ",DepositToAccountRef_ListID"
                            strValues = strValues & ",@DepositToAccountRef_ListID"
                        End If
                        If Not oReceivePayment.DepositToAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", oReceivePayment.DepositToAccountRef_FullName)
                            strColumns = strColumns & ",DepositToAccountRef_FullName"
                            strValues = strValues & ",@DepositToAccountRef_FullName"
                        End If
                        If Not oReceivePayment.UnusedPayment = "" Then
                            .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(oReceivePayment.UnusedPayment, Globalization.CultureInfo.InvariantCulture))
                            strColumns = strColumns & ",UnusedPayment"
                            strValues = strValues & ",@UnusedPayment"
                        End If
                        If Not oReceivePayment.UnusedCredits = "" Then
                            .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(oReceivePayment.UnusedCredits, Globalization.CultureInfo.InvariantCulture))
                            strColumns = strColumns & ",UnusedCredits"
                            strValues = strValues & ",@UnusedCredits"
                        End If
                        If Not oReceivePayment.CCTII_CreditCardNumber = "" Then
                            ' The insert tests the same card fields as the update, in the same
                            ' order. Keeping the order identical makes the two branches easy to
                            ' compare when a column is added.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", oReceivePayment.CCTII_CreditCardNumber)
                            strColumns = strColumns & ",CCTII_CreditCardNumber"
                            strValues = strValues & ",@CCTII_CreditCardNumber"
                        End If
                        If Not oReceivePayment.CCTII_ExpirationMonth = "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(oReceivePayment.CCTII_ExpirationMonth))
                            strColumns = strColumns & ",CCTII_ExpirationMonth"
                            strValues = strValues & ",@CCTII_ExpirationMonth"
                        End If
                        If Not oReceivePayment.CCTII_ExpirationYear = "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(oReceivePayment.CCTII_ExpirationYear))
                            strColumns = strColumns & ",CCTII_ExpirationYear"
                            strValues = strValues & ",@CCTII_ExpirationYear"
                        End If
                        If Not oReceivePayment.CCTII_NameOnCard = "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", oReceivePayment.CCTII_NameOnCard)
                            strColumns = strColumns & ",CCTII_NameOnCard"
                            strValues = strValues & ",@CCTII_NameOnCard"
                        End If
                        If Not oReceivePayment.CCTII_CreditCardAddress = "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", oReceivePayment.CCTII_CreditCardAddress)
                            strColumns = strColumns & ",CCTII_CreditCardAddress"
                            strValues = strValues & ",@CCTII_CreditCardAddress"
                        End If
                        If Not oReceivePayment.CCTII_CreditCardPostalCode = "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oReceivePayment.CCTII_CreditCardPostalCode)
                            strColumns = strColumns & ",CCTII_CreditCardPostalCode"
                            strValues = strValues & ",@CCTII_CreditCardPostalCode"
                        End If
                        If Not oReceivePayment.CCTII_CommercialCardCode = "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", oReceivePayment.CCTII_CommercialCardCode)
                            strColumns = strColumns & ",CCTII_CommercialCardCode"
                            strValues = strValues & ",@CCTII_CommercialCardCode"
                        End If
                        If Not oReceivePayment.CCTII_TransactionMode = "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", oReceivePayment.CCTII_TransactionMode)
                            strColumns = strColumns & ",CCTII_TransactionMode"
                            strValues = strValues & ",@CCTII_TransactionMode"
                        End If
                        If Not oReceivePayment.CCTII_CreditCardTxnType = "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oReceivePayment.CCTII_CreditCardTxnType)
                            strColumns = strColumns & ",CCTII_CreditCardTxnType"
                            strValues = strValues & ",@CCTII_CreditCardTxnType"
                        End If
                        If Not oReceivePayment.CCTRI_ResultCode = "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(oReceivePayment.CCTRI_ResultCode))
                            strColumns = strColumns & ",CCTRI_ResultCode"
                            strValues = strValues & ",@CCTRI_ResultCode"
                        End If
                        If Not oReceivePayment.CCTRI_ResultMessage = "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", oReceivePayment.CCTRI_ResultMessage)
                            strColumns = strColumns & ",CCTRI_ResultMessage"
                            strValues = strValues & ",@CCTRI_ResultMessage"
                        End If
                        If Not oReceivePayment.CCTRI_CreditCardTransID = "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oReceivePayment.CCTRI_CreditCardTransID)
                            strColumns = strColumns & ",CCTRI_CreditCardTransID"
                            strValues = strValues & ",@CCTRI_CreditCardTransID"
                        End If
                        If Not oReceivePayment.CCTRI_MerchantAccountNumber = "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oReceivePayment.CCTRI_MerchantAccountNumber)
                            strColumns = strColumns & ",CCTRI_MerchantAccountNumber"
                            strValues = strValues & ",@CCTRI_MerchantAccountNumber"
                        End If
                        If Not oReceivePayment.CCTRI_AuthorizationCode = "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oReceivePayment.CCTRI_AuthorizationCode)
                            strColumns = strColumns & ",CCTRI_AuthorizationCode"
                            strValues = strValues & ",@CCTRI_AuthorizationCode"
                        End If
                        If Not oReceivePayment.CCTRI_AVSStreet = "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", oReceivePayment.CCTRI_AVSStreet)
                            strColumns = strColumns & ",CCTRI_AVSStreet"
                            strValues = strValues & ",@CCTRI_AVSStreet"
                        End If
                        If Not oReceivePayment.CCTRI_AVSZip = "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", oReceivePayment.CCTRI_AVSZip)
                            strColumns = strColumns & ",CCTRI_AVSZip"
                            strValues = strValues & ",@CCTRI_AVSZip"
                        End If
                        If Not oReceivePayment.CCTRI_CardSecurityCodeMatch = "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oReceivePayment.CCTRI_CardSecurityCodeMatch)
                            strColumns = strColumns & ",CCTRI_CardSecurityCodeMatch"
                            strValues = strValues & ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If Not oReceivePayment.CCTRI_ReconBatchID = "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", oReceivePayment.CCTRI_ReconBatchID)
                            strColumns = strColumns & ",CCTRI_ReconBatchID"
                            strValues = strValues & ",@CCTRI_ReconBatchID"
                        End If
                        If Not oReceivePayment.CCTRI_PaymentGroupingCode = "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(oReceivePayment.CCTRI_PaymentGroupingCode))
                            strColumns = strColumns & ",CCTRI_PaymentGroupingCode"
                            strValues = strValues & ",@CCTRI_PaymentGroupingCode"
                        End If
                        If Not oReceivePayment.CCTRI_PaymentStatus = "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", oReceivePayment.CCTRI_PaymentStatus)
                            strColumns = strColumns & ",CCTRI_PaymentStatus"
                            strValues = strValues & ",@CCTRI_PaymentStatus"
                        End If
                        If Not oReceivePayment.CCTRI_TxnAuthorizationTime = "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oReceivePayment.CCTRI_TxnAuthorizationTime))
                            strColumns = strColumns & ",CCTRI_TxnAuthorizationTime"
                            strValues = strValues & ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If Not oReceivePayment.CCTRI_TxnAuthorizationStamp = "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(oReceivePayment.CCTRI_TxnAuthorizationStamp))
                            strColumns = strColumns & ",CCTRI_TxnAuthorizationStamp"
                            strValues = strValues & ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If Not oReceivePayment.CCTRI_ClientTransID = "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", oReceivePayment.CCTRI_ClientTransID)
                            strColumns = strColumns & ",CCTRI_ClientTransID"
                            strValues = strValues & ",@CCTRI_ClientTransID"
                        End If
                        If Not oReceivePayment.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oReceivePayment.ExternalGUID)
                            strColumns = strColumns & ",ExternalGUID"
                            strValues = strValues & ",@ExternalGUID"
                        End If
                        If Not oReceivePayment.CustomField1 = "" Then
                            ' The fifteen custom fields appear in the same order as in the update.
                            ' Each adds its column and its value together, which keeps the two
                            ' lists aligned by position.
                            .Parameters.AddWithValue("@CustomField1", oReceivePayment.CustomField1)
                            strColumns = strColumns & ",CustomField1"
                            strValues = strValues & ",@CustomField1"
                        End If
                        If Not oReceivePayment.CustomField2 = "" Then
                            .Parameters.AddWithValue("@CustomField2", oReceivePayment.CustomField2)
                            strColumns = strColumns & ",CustomField2"
                            strValues = strValues & ",@CustomField2"
                        End If
                        If Not oReceivePayment.CustomField3 = "" Then
                            .Parameters.AddWithValue("@CustomField3", oReceivePayment.CustomField3)
                            strColumns = strColumns & ",CustomField3"
                            strValues = strValues & ",@CustomField3"
                        End If
                        If Not oReceivePayment.CustomField4 = "" Then
                            .Parameters.AddWithValue("@CustomField4", oReceivePayment.CustomField4)
                            strColumns = strColumns & ",CustomField4"
                            strValues = strValues & ",@CustomField4"
                        End If
                        If Not oReceivePayment.CustomField5 = "" Then
                            .Parameters.AddWithValue("@CustomField5", oReceivePayment.CustomField5)
                            strColumns = strColumns & ",CustomField5"
                            strValues = strValues & ",@CustomField5"
                        End If
                        If Not oReceivePayment.CustomField6 = "" Then
                            .Parameters.AddWithValue("@CustomField6", oReceivePayment.CustomField6)
                            strColumns = strColumns & ",CustomField6"
                            strValues = strValues & ",@CustomField6"
                        End If
                        If Not oReceivePayment.CustomField7 = "" Then
                            .Parameters.AddWithValue("@CustomField7", oReceivePayment.CustomField7)
                            strColumns = strColumns & ",CustomField7"
                            strValues = strValues & ",@CustomField7"
                        End If
                        If Not oReceivePayment.CustomField8 = "" Then
                            .Parameters.AddWithValue("@CustomField8", oReceivePayment.CustomField8)
                            strColumns = strColumns & ",CustomField8"
                            strValues = strValues & ",@CustomField8"
                        End If
                        If Not oReceivePayment.CustomField9 = "" Then
                            .Parameters.AddWithValue("@CustomField9", oReceivePayment.CustomField9)
                            strColumns = strColumns & ",CustomField9"
                            strValues = strValues & ",@CustomField9"
                        End If
                        If Not oReceivePayment.CustomField10 = "" Then
                            .Parameters.AddWithValue("@CustomField10", oReceivePayment.CustomField10)
                            strColumns = strColumns & ",CustomField10"
                            strValues = strValues & ",@CustomField10"
                        End If
                        If Not oReceivePayment.CustomField11 = "" Then
                            .Parameters.AddWithValue("@CustomField11", oReceivePayment.CustomField11)
                            strColumns = strColumns & ",CustomField11"
                            strValues = strValues & ",@CustomField11"
                        End If
                        If Not oReceivePayment.CustomField12 = "" Then
                            .Parameters.AddWithValue("@CustomField12", oReceivePayment.CustomField12)
                            strColumns = strColumns & ",CustomField12"
                            strValues = strValues & ",@CustomField12"
                        End If
                        If Not oReceivePayment.CustomField13 = "" Then
                            .Parameters.AddWithValue("@CustomField13", oReceivePayment.CustomField13)
                            strColumns = strColumns & ",CustomField13"
                            strValues = strValues & ",@CustomField13"
                        End If
                        If Not oReceivePayment.CustomField14 = "" Then
                            .Parameters.AddWithValue("@CustomField14", oReceivePayment.CustomField14)
                            strColumns = strColumns & ",CustomField14"
                            strValues = strValues & ",@CustomField14"
                        End If
                        If Not oReceivePayment.CustomField15 = "" Then
                            .Parameters.AddWithValue("@CustomField15", oReceivePayment.CustomField15)
                            strColumns = strColumns & ",CustomField15"
                            strValues = strValues & ",@CustomField15"
                        End If
                        ' UserData is the last optional column. The update branch also writes it,
                        ' after LSData.
                        If Not oReceivePayment.UserData = "" Then
                            ' In the insert, UserData is written whenever it is non-empty, the
                            ' same as in the update. Here no LSData entry precedes it, because the
                            ' insert never writes LSData.
                            .Parameters.AddWithValue("@UserData", oReceivePayment.UserData)
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If
                        ' Each column and its value are appended together and in the same order,
                        ' which keeps the two lists aligned. Example: with only TxnID, TxnDate and
                        ' TotalAmount set, the result is "INSERT INTO receivepayment (
                        ' TxnID,TxnDate,TotalAmount ) VALUES ( @TxnID,@TxnDate,@TotalAmount )".
                        strSQL = strSQL & strColumns.TrimStart(","c) & " ) VALUES ( " & strValues.TrimStart(","c) & " )"

                        ' If every field was empty, both lists are empty and the text is "INSERT
                        ' INTO receivepayment (  ) VALUES (  )". SQL Server rejects that at
                        ' ExecuteNonQuery, and the Catch logs it like any other failure.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With

                    commandSQL.ExecuteNonQuery()
                    ' As with the update, the row count is not read. One successful statement adds
                    ' one to gRowsAdded.
                    commandSQL.Dispose()
                    ' Like gRowsUpdated, gRowsAdded is incremented only after the insert succeeds.
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' commandSQL is not declared in this method and is reassigned for every statement,
                ' so here it refers to the last command created, whether the failure came while
                ' building it or while running it. In the log, a Nothing TxnID is joined as an
                ' empty string.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' Only parameter names appear in strSQL, not values. The log shows which columns
                ' were being written, as far as the statement was built before the failure. The
                ' loop then continues with the next payment.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & oReceivePayment.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                'Logger entry
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                'Error logging
            End Try
        Next


        ' The sub-table pass starts only after every payment has gone through the first pass. It
        ' also runs for payments whose own row failed to write, because nothing records that
        ' failure here.
        If gSupportSubTablesPopulate = True Then
            'INSERTS SUBTABLES
            For Each oReceivePayment In _receivePaymentList
                ' A payment with no applied transactions gets no cancel check and no progress
                ' event. The Else branch below only clears its existing applied rows.
                If oReceivePayment.appliedToTxnRetList.Count > 0 Then
                    ' One Try wraps a whole payment's child write, from the cancel check through
                    ' COMMIT. A failure in any applied or linked row therefore lands in the Catch
                    ' that rolls back, and the next payment starts with a fresh Try.
                    Try
                        ' In this pass the cancel flag is checked only for payments that have
                        ' applied rows, once per payment. Exiting here leaves the earlier
                        ' payments' child rows in place.
                        If gCancel = True Then
                            ' The check comes before BEGIN TRANSACTION, so leaving here never
                            ' leaves a transaction open on oConnSQL. The payments not yet reached
                            ' keep their old child rows.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This runs once per payment, before any of its applied rows are inserted,
                        ' and is keyed by the payment's TxnID. Payments with an empty applied list
                        ' have their existing appliedtotxnret rows cleared in the Else branch
                        ' below instead.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The delete runs after BEGIN TRANSACTION, which is what lets the rollback
                        ' in the Catch restore the old applied rows. With the two calls in the
                        ' other order, the delete would commit on its own, and a later failure
                        ' would leave the payment with no applied rows at all.
                        DeleteChildRecordFromDB("appliedtotxnret", oReceivePayment.TxnID)

                        ' The status text is raised once per payment with applied rows. Payments
                        ' that reach the Else branch raise no status or record events in this
                        ' pass.
                        RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                        ' The progress counter restarts for each payment and counts only applied
                        ' rows. For example, a payment with 3 applied transactions reports 1/3,
                        ' 2/3, 3/3. Linked inserts raise no progress events.
                        Dim cntr As Int64 = 0
                        ' cnt1 is taken once, before the loop, and is the denominator of every
                        ' RecordEvent for this payment. The linked rows are not included in it.
                        Dim cnt1 As Int64 = oReceivePayment.appliedToTxnRetList.Count
                        For Each oAppliedToTxnRet As AppliedToTxnRet In oReceivePayment.appliedToTxnRetList
                            cntr += 1
                            RaiseEvent RecordEvent(cntr, cnt1)
                            ' These are reset for each applied row, for the same reason as at 312.
                            strColumns = ""
                            strValues = ""
                            ' The applied insert is built with the same comma-and-trim scheme as
                            ' the payment insert, from lists cleared just above.
                            strSQL = "INSERT INTO appliedtotxnret ( "

                            ' The new command sets no Transaction property. It runs inside the
                            ' transaction opened above only because it uses the same oConnSQL on
                            ' which BEGIN TRANSACTION was run.
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnID is again the only column without a leading comma; without it
                                ' the leading comma is trimmed when the statement is put together.
                                If Not oAppliedToTxnRet.TxnID = "" Then
                                    ' This is the applied row's own TxnID. The linked-row delete
                                    ' that follows this insert is keyed on the same value.
                                    .Parameters.AddWithValue("@TxnID", oAppliedToTxnRet.TxnID)
                                    strColumns = strColumns & "TxnID"
                                    strValues = strValues & "@TxnID"
                                End If
                                If Not oAppliedToTxnRet.TxnType = "" Then
                                    .Parameters.AddWithValue("@TxnType", oAppliedToTxnRet.TxnType)
                                    strColumns = strColumns & ",TxnType"
                                    strValues = strValues & ",@TxnType"
                                End If
                                If Not oAppliedToTxnRet.TxnDate = "" Then
                                    ' A date that cannot be parsed here throws inside the
                                    ' transaction. The whole payment's child write is then rolled
                                    ' back, including applied rows already inserted before this
                                    ' one.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oAppliedToTxnRet.TxnDate))
                                    strColumns = strColumns & ",TxnDate"
                                    strValues = strValues & ",@TxnDate"
                                End If
                                If Not oAppliedToTxnRet.RefNumber = "" Then
                                    .Parameters.AddWithValue("@RefNumber", oAppliedToTxnRet.RefNumber)
                                    strColumns = strColumns & ",RefNumber"
                                    strValues = strValues & ",@RefNumber"
                                End If
                                If Not oAppliedToTxnRet.BalanceRemaining = "" Then
                                    ' Remaining balances and credits use invariant-culture decimal
                                    ' parsing. For example, "0.00" is stored as 0.00, while an
                                    ' empty value leaves the column out so it takes the column's
                                    ' default.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(oAppliedToTxnRet.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    strColumns = strColumns & ",BalanceRemaining"
                                    strValues = strValues & ",@BalanceRemaining"
                                End If
                                If Not oAppliedToTxnRet.CreditRemaining = "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(oAppliedToTxnRet.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    strColumns = strColumns & ",CreditRemaining"
                                    strValues = strValues & ",@CreditRemaining"
                                End If
                                If Not oAppliedToTxnRet.CreditRemainingInHomeCurrency = "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(oAppliedToTxnRet.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    strColumns = strColumns & ",CreditRemainingInHomeCurrency"
                                    strValues = strValues & ",@CreditRemainingInHomeCurrency"
                                End If
                                If Not oAppliedToTxnRet.RefundAmountInHomeCurrency = "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(oAppliedToTxnRet.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    strColumns = strColumns & ",RefundAmountInHomeCurrency"
                                    strValues = strValues & ",@RefundAmountInHomeCurrency"
                                End If
                                If Not oAppliedToTxnRet.Amount = "" Then
                                    ' For example, "-25.00" is stored as -25.00, but "(25.00)"
                                    ' throws FormatException and rolls back the payment's child
                                    ' rows.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oAppliedToTxnRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strColumns = strColumns & ",Amount"
                                    strValues = strValues & ",@Amount"
                                End If
                                If Not oAppliedToTxnRet.DiscountAmount = "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(oAppliedToTxnRet.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    strColumns = strColumns & ",DiscountAmount"
                                    strValues = strValues & ",@DiscountAmount"
                                End If
                                If Not oAppliedToTxnRet.DiscountAccountRef_ListID = "" Then
                                    ' The discount account and class pairs are tested one field at
                                    ' a time, like the payment's reference pairs, so a row can
                                    ' receive one half of a pair without the other.
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", oAppliedToTxnRet.DiscountAccountRef_ListID)
                                    strColumns = strColumns & ",DiscountAccountRef_ListID"
                                    strValues = strValues & ",@DiscountAccountRef_ListID"
                                End If
                                If Not oAppliedToTxnRet.DiscountAccountRef_FullName = "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", oAppliedToTxnRet.DiscountAccountRef_FullName)
                                    strColumns = strColumns & ",DiscountAccountRef_FullName"
                                    strValues = strValues & ",@DiscountAccountRef_FullName"
                                End If
                                If Not oAppliedToTxnRet.DiscountClassRef_ListID = "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", oAppliedToTxnRet.DiscountClassRef_ListID)
                                    strColumns = strColumns & ",DiscountClassRef_ListID"
                                    strValues = strValues & ",@DiscountClassRef_ListID"
                                End If
                                If Not oAppliedToTxnRet.DiscountClassRef_FullName = "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", oAppliedToTxnRet.DiscountClassRef_FullName)
                                    strColumns = strColumns & ",DiscountClassRef_FullName"
                                    strValues = strValues & ",@DiscountClassRef_FullName"
                                End If
                                ' PARENT_IDKEY is written exactly as it comes on the object. This
                                ' method does not set it from the payment.
                                If Not oAppliedToTxnRet.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oAppliedToTxnRet.PARENT_IDKEY)
                                    strColumns = strColumns & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means the value is absent, and the column is left
                                ' out of the INSERT. Any other value, including 0, is written.
                                If Not oAppliedToTxnRet.SeqNum = -1 Then
                                    ' SeqNum is passed as a string, so AddWithValue sends text,
                                    ' and SQL Server converts it to the column's type when
                                    ' inserting.
                                    .Parameters.AddWithValue("@SeqNum", oAppliedToTxnRet.SeqNum.ToString)
                                    strColumns = strColumns & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If
                                ' Worked example: with TxnID empty and only TxnType, Amount and a
                                ' SeqNum of 0 present, the lists are ",TxnType,Amount,SeqNum" and
                                ' ",@TxnType,@Amount,@SeqNum". After trimming, the statement is
                                ' "INSERT INTO appliedtotxnret ( TxnType,Amount,SeqNum ) VALUES (
                                ' @TxnType,@Amount,@SeqNum )".
                                strSQL = strSQL & strColumns.TrimStart(","c) & " ) VALUES ( " & strValues.TrimStart(","c) & " )"

                                ' The command is bound to the connection only after its text is
                                ' complete, the same as for the payment row.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With

                            ' Each applied row is inserted before its linked rows, so they follow
                            ' it in the same order.
                            commandSQL.ExecuteNonQuery()
                            ' The linked rows are then deleted by the applied row's TxnID, not the
                            ' payment's. This happens inside the same transaction, once per
                            ' applied row and after its insert, so a rollback restores them as
                            ' well.
                            commandSQL.Dispose()
                            'linktxnList 
                            DeleteChildRecordFromDB("linkedtxnret", oAppliedToTxnRet.TxnID)
                            ' An empty linked list inserts nothing. Its linkedtxnret rows were
                            ' still handled by the call at 773.
                            For Each oLinkedTxn As LinkedTxn In oAppliedToTxnRet.linkedTxnList
                                ' These are reset for each linked row. Otherwise the lists from
                                ' the applied insert just above would carry into this one.
                                strColumns = ""
                                strValues = ""
                                ' The linked insert reuses strSQL, strColumns and strValues. From
                                ' here on, a failure logs a linked-row statement, not the applied
                                ' one.
                                strSQL = "INSERT INTO linkedtxnret ( "

                                ' Each linked row gets its own command, with no Transaction
                                ' property, and it joins the open transaction through oConnSQL in
                                ' the same way as the applied insert.
                                commandSQL = New SqlClient.SqlCommand
                                With commandSQL
                                    .Parameters.Clear()

                                    ' As in the other inserts, an empty TxnID leaves the first
                                    ' entry without its usual place, and the trim below removes
                                    ' the comma left in front of the next present column.
                                    If Not oLinkedTxn.TxnID = "" Then
                                        .Parameters.AddWithValue("@TxnID", oLinkedTxn.TxnID)
                                        strColumns = strColumns & "TxnID"
                                        strValues = strValues & "@TxnID"
                                    End If
                                    If Not oLinkedTxn.TxnType = "" Then
                                        .Parameters.AddWithValue("@TxnType", oLinkedTxn.TxnType)
                                        strColumns = strColumns & ",TxnType"
                                        strValues = strValues & ",@TxnType"
                                    End If
                                    If Not oLinkedTxn.TxnDate = "" Then
                                        ' The linked date is parsed with the current culture. A
                                        ' failure rolls back this payment's applied rows as well
                                        ' as its linked rows.
                                        .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oLinkedTxn.TxnDate))
                                        strColumns = strColumns & ",TxnDate"
                                        strValues = strValues & ",@TxnDate"
                                    End If
                                    If Not oLinkedTxn.RefNumber = "" Then
                                        .Parameters.AddWithValue("@RefNumber", oLinkedTxn.RefNumber)
                                        strColumns = strColumns & ",RefNumber"
                                        strValues = strValues & ",@RefNumber"
                                    End If
                                    If Not oLinkedTxn.LinkType = "" Then
                                        ' LinkType is stored as text exactly as received. No check
                                        ' of its value is made here.
                                        .Parameters.AddWithValue("@LinkType", oLinkedTxn.LinkType)
                                        strColumns = strColumns & ",LinkType"
                                        strValues = strValues & ",@LinkType"
                                    End If
                                    If Not oLinkedTxn.Amount = "" Then
                                        ' Linked amounts follow the same invariant-culture rules.
                                        ' For example, "12,50" would be stored as 1250.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                        strColumns = strColumns & ",Amount"
                                        strValues = strValues & ",@Amount"
                                    End If
                                    If Not oLinkedTxn.PARENT_IDKEY = "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", oLinkedTxn.PARENT_IDKEY)
                                        strColumns = strColumns & ",PARENT_IDKEY"
                                        strValues = strValues & ",@PARENT_IDKEY"
                                    End If
                                    ' The same -1 rule as for applied rows: -1 leaves SeqNum out,
                                    ' and any other value is sent as text.
                                    If Not oLinkedTxn.SeqNum = -1 Then
                                        .Parameters.AddWithValue("@SeqNum", oLinkedTxn.SeqNum.ToString)
                                        strColumns = strColumns & ",SeqNum"
                                        strValues = strValues & ",@SeqNum"
                                    End If
                                    ' For example, a linked row with TxnID, LinkType and Amount
                                    ' gives "INSERT INTO linkedtxnret ( TxnID,LinkType,Amount )
                                    ' VALUES ( @TxnID,@LinkType,@Amount )".
                                    strSQL = strSQL & strColumns.TrimStart(","c) & " ) VALUES ( " & strValues.TrimStart(","c) & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = strSQL
                                End With

                                ' A failing linked insert stops both loops for this payment. The
                                ' remaining linked rows and applied rows are not attempted, and
                                ' control goes to the Catch.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                            Next 'linkedTxn

                        Next 'app to txn
                        ' COMMIT is reached only when every applied and linked row of this payment
                        ' was inserted. No cancel check falls between BEGIN and COMMIT, so a
                        ' cancel cannot interrupt a payment halfway.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' The command is disposed before the rollback so it no longer holds the
                        ' connection's resources. The rollback then undoes this payment's delete
                        ' and inserts as one unit.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' A failure anywhere in this payment's applied or linked rows stops the
                        ' rest of that payment's child rows, and the delete and the rows already
                        ' inserted for it are rolled back, so its stored rows stay as they were.
                        ' The loop then moves on to the next payment. The logged statement is the
                        ' last one built, which may belong to a linked row rather than an applied
                        ' row.
                        RollbackSQLServerTxn()
                        ' Neither gRecordSent nor any row counter changes in this pass, so a
                        ' child-row failure shows up only in the log entry and in NewError.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & oReceivePayment.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        'Logger entry
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                        'Error logging
                    End Try
                Else
                    ' This delete sits outside any Try and any transaction and is not preceded by
                    ' a cancel check. It commits at once, and if it throws, the exception leaves
                    ' SQLServerPopulate and the remaining payments get no sub-table work.
                    DeleteChildRecordFromDB("appliedtotxnret", oReceivePayment.TxnID)
                End If 'app to txn
            Next  'rp
        End If

    End Sub
#End Region

End Class
