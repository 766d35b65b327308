Imports EDIDatabaseEngine.Common
Imports EDIDatabaseEngine.SQLserver
Imports Enumerations
Imports SDKQBConnection.CoreEngine
Imports SDKDatabase.CoreEngine
Imports MySql.Data.MySqlClient

Partial Public Class ReceivePayments

    ''' <summary>
    ''' Writes each payment in _receivePaymentList to receivepayment, updating it when a row with
    ''' its TxnID is counted and inserting it otherwise. When gSupportSubTablesPopulate is set, a
    ''' second pass then writes the appliedtotxnret and linkedtxnret rows. All payment rows are
    ''' handled before any child row. Every statement runs on oConnOracle, which must already be
    ''' open, through the commandOracle variable declared outside this method. A failing payment is
    ''' logged and skipped, and the loop continues with the next one.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _receivePaymentList As List(Of ReceivePayment))

        ' sqlTable holds only the SELECT COUNT text for the existence check. Because it is kept
        ' apart from sqlCommand, the text logged when a payment fails is the write statement being
        ' built, never the lookup.
        Dim sqlTable As String = ""
        ' sqlCommand is shared by the payment update, the payment insert and both child inserts,
        ' in both passes. Each statement rebuilds it from its own starting text, and both Catch
        ' blocks log whatever it holds when the failure happens.
        Dim sqlCommand As String = ""
        ' sqlColumns and sqlValues are built side by side for inserts and must grow in step. Each
        ' non-empty field appends its column name to one and its placeholder, in the same
        ' position, to the other.
        Dim sqlColumns As String = ""
        ' sqlValues is reset to an empty string together with sqlColumns at the start of each
        ' insert in both passes. The update branch neither reads nor clears either one, so after
        ' an update they still hold the last insert's text until the next insert resets them.
        Dim sqlValues As String = ""
        ' countNum is an Object so it can hold ExecuteScalar's result, and the comparison below is
        ' late-bound. Only the existence check sets it, and it is not reset for each payment. When
        ' the check is skipped, the branch is chosen by the last count read, or by 0 if no check
        ' has run yet in this call.
        Dim countNum As Object = 0

        ' This Try has no Catch. Anything that escapes the per-payment handler, such as
        ' enumerating a Nothing list, goes straight to the caller and skips the child pass.
        Try
            'read db into payment repeat object
            For Each iReceivePayment As ReceivePayment In _receivePaymentList
                ' This Try covers the cancel check and the two progress events as well as the
                ' database work. An exception thrown by a StatusEvent or RecordEvent handler is
                ' therefore caught below and logged as a failure of this payment, and the loop
                ' goes on with the next one.
                Try

                    ' gCancel is read before gRecordSent is raised, so the payment at which the
                    ' cancel is seen is not counted as sent. It is read once per payment, so a
                    ' cancel set while a payment's statement is running takes effect only when the
                    ' next payment starts.
                    If gCancel Then
                        ' CancelEvent is raised before the Return, so its handlers run while this
                        ' method is still active, before control goes back to the caller.
                        RaiseEvent CancelEvent()
                        ' Return leaves the whole method, so the child-table pass below is skipped
                        ' even for payments already written in this run. Nothing here undoes the
                        ' payment rows written before the cancel.
                        Return
                    End If

                    ' The count is raised before any database work, so payments that fail still
                    ' advance the progress shown through RecordEvent.
                    gRecordSent += 1

                    ' sqlCommand is cleared before the existence check so that a failure in the
                    ' check logs an empty statement instead of the text built for the previous
                    ' payment.
                    sqlCommand = ""
                    ' The status text names the payment table and is the same on every iteration.
                    ' Listeners see the same message repeated once per payment, not a description
                    ' of the record.
                    RaiseEvent StatusEvent("Sending to database: ReceivePayment")
                    ' gRecordSent is not reset in this method, so the pair reported here continues
                    ' from the value it held on entry. Example: entering with 0 and gtotalRecord
                    ' 10, the third payment reports 3 of 10. Entering with 5, the third payment
                    ' reports 8 of 10.
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                    'Check if record already exist
                    If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                        ' The existence check runs only when gSupportUserDataField is set,
                        ' gAppendData is empty or a refresh is writing. VB's Or evaluates both sides.
                        sqlTable = "SELECT COUNT(*) FROM receivepayment WHERE TxnID = :TxnID"
                        ' This command gets its text and connection through the constructor. The
                        ' write commands below are created empty and get both at the end of their
                        ' With blocks. With a single :TxnID placeholder, positional binding cannot
                        ' put a value in the wrong place here.
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlTable, oConnOracle)
                        ' A Nothing TxnID is sent as an empty string. Oracle treats the empty
                        ' string as NULL, and "TxnID = NULL" is never true, so the count is 0 and
                        ' the payment takes the insert path.
                        commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(iReceivePayment.TxnID, "")))
                        ' COUNT(*) always returns exactly one row, so the result is never null. A
                        ' count of 2 or more also takes the update path, and that update's WHERE
                        ' then writes every row sharing this TxnID.
                        countNum = commandOracle.ExecuteScalar
                        ' If ExecuteScalar throws, this Dispose is skipped. commandOracle still
                        ' references this command, though, so the Catch below disposes it.
                        commandOracle.Dispose()
                    End If

                    ' The late-bound comparison accepts whatever numeric type ExecuteScalar
                    ' returned; any count above zero selects the update path.
                    If countNum > 0 Then ' Found record, so update.
                        ' The trailing space after Set is part of the exact text that the Replace
                        ' after LSData searches for. Changing the spacing here without changing
                        ' that Replace leaves a stray leading comma in the SET list, and Oracle
                        ' rejects the statement.
                        sqlCommand = "UPDATE receivepayment Set "
                        ' A new command is used for each statement, so parameters from the
                        ' existence check or from an earlier payment do not carry over.
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                        ' Connection, CommandType and CommandText are assigned only at the end of
                        ' this With block. Until then the command is just a parameter collection,
                        ' filled in step with the pieces appended to sqlCommand.
                        With commandOracle
                            .Parameters.Clear()

                            ' Each field is written only when it is non-empty. A field that is
                            ' empty in the payment is left out of SET, so the stored column keeps
                            ' its old value. An update never blanks a column this way, except
                            ' LSData below. Example: with only TimeCreated, TxnNumber and TxnID
                            ' set, the text becomes "UPDATE receivepayment Set TimeCreated
                            ' =:TimeCreated,TxnNumber=:TxnNumber,LSData=:LSData WHERE
                            ' TxnID=:TxnID". The parameters are added in that same order.
                            If iReceivePayment.TimeCreated <> "" Then
                                ' Convert.ToDateTime parses with the current culture, so the same
                                ' text can give different dates on machines with different
                                ' regional settings. A string that does not parse throws, which
                                ' sends this payment to the Catch below before any statement is
                                ' executed for it.
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(iReceivePayment.TimeCreated)))
                                ' This is the only SET piece written without a leading comma;
                                ' every later piece starts with one. It has to stay first; without
                                ' a TimeCreated the leading comma is removed once the SET list is
                                ' built.
                                sqlCommand &= "TimeCreated =:TimeCreated"
                            End If

                            ' VB's <> treats a Nothing string as equal to "", so a field that is
                            ' Nothing is skipped like an empty one and never reaches
                            ' Convert.ToDateTime. When TimeCreated was empty and this field is
                            ' set, this piece opens the SET list, and its leading comma is the one
                            ' the Replace after LSData removes.
                            If iReceivePayment.TimeModified <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(iReceivePayment.TimeModified)))
                                sqlCommand &= ",TimeModified=:TimeModified"
                            End If

                            ' EditSequence is sent as text exactly as received. The WHERE clause
                            ' matches on TxnID alone and never compares the stored EditSequence,
                            ' so the update overwrites the row whatever sequence value it held.
                            If iReceivePayment.EditSequence <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", iReceivePayment.EditSequence))
                                sqlCommand &= ",EditSequence=:EditSequence"
                            End If

                            ' TxnNumber is bound as text and not parsed here. A non-numeric value
                            ' reaches Oracle unchanged, and any conversion or rejection happens
                            ' there according to the column type.
                            If iReceivePayment.TxnNumber <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", iReceivePayment.TxnNumber))
                                sqlCommand &= ",TxnNumber=:TxnNumber"
                            End If

                            ' The ListID and FullName of each reference are written independently.
                            ' If a payment carries only CustomerRef_ListID, the update changes
                            ' that column and keeps the stored CustomerRef_FullName, so the stored
                            ' pair can mix a new ListID with an old FullName.
                            If iReceivePayment.CustomerRef_ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", iReceivePayment.CustomerRef_ListID))
                                sqlCommand &= ",CustomerRef_ListID=:CustomerRef_ListID"
                            End If

                            If iReceivePayment.CustomerRef_FullName <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", iReceivePayment.CustomerRef_FullName))
                                sqlCommand &= ",CustomerRef_FullName=:CustomerRef_FullName"
                            End If

                            ' The ARAccountRef pair follows the same rule: each half is written
                            ' only when it is non-empty, so one can change without the other.
                            If iReceivePayment.ARAccountRef_ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_ListID", iReceivePayment.ARAccountRef_ListID))
                                sqlCommand &= ",ARAccountRef_ListID=:ARAccountRef_ListID"
                            End If

                            If iReceivePayment.ARAccountRef_FullName <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_FullName", iReceivePayment.ARAccountRef_FullName))
                                sqlCommand &= ",ARAccountRef_FullName=:ARAccountRef_FullName"
                            End If

                            ' TxnDate goes through Convert.ToDateTime with the current culture,
                            ' like the time fields. A date-only string becomes a DateTime at
                            ' midnight of that day, and that full value is what is bound.
                            If iReceivePayment.TxnDate <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(iReceivePayment.TxnDate)))
                                sqlCommand &= ",TxnDate=:TxnDate"
                            End If

                            ' RefNumber is bound as text and plays no part in finding the row. Two
                            ' payments with the same RefNumber but different TxnIDs update
                            ' separate rows.
                            If iReceivePayment.RefNumber <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", iReceivePayment.RefNumber))
                                sqlCommand &= ",RefNumber=:RefNumber"
                            End If

                            ' Only TotalAmount, ExchangeRate, TotalAmountInHomeCurrency,
                            ' UnusedPayment and UnusedCredits are sent as decimals. TimeCreated,
                            ' TimeModified, TxnDate and CCTRI_TxnAuthorizationTime are sent as
                            ' dates, and every other field is sent as text. The insert branch uses
                            ' the same split.
                            If iReceivePayment.TotalAmount <> "" Then
                                ' Convert.ToDecimal uses the invariant culture, so "12.50" is
                                ' twelve and a half on any machine. A failed parse sends the payment
                                ' to the Catch with nothing written for it.
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(iReceivePayment.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                ' Because NumberStyles.Number allows group separators, "1,250.00"
                                ' parses to 1250.00. Group separators are not checked for
                                ' position, so "12,50" also parses, as 1250 rather than 12.5.
                                sqlCommand &= ",TotalAmount=:TotalAmount"
                            End If

                            ' The CurrencyRef pair is written independently, like the other
                            ' references, so a payment carrying only one half leaves the other
                            ' half as stored.
                            If iReceivePayment.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", iReceivePayment.CurrencyRef_ListID))
                                sqlCommand &= ",CurrencyRef_ListID=:CurrencyRef_ListID"
                            End If

                            If iReceivePayment.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", iReceivePayment.CurrencyRef_FullName))
                                sqlCommand &= ",CurrencyRef_FullName=:CurrencyRef_FullName"
                            End If

                            ' ExchangeRate uses the same invariant parse. Exponent notation such
                            ' as "1E-3" is not accepted by NumberStyles.Number, so such a value
                            ' throws and sends the payment to the Catch with nothing written for
                            ' it.
                            If iReceivePayment.ExchangeRate <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(iReceivePayment.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                                sqlCommand &= ",ExchangeRate=:ExchangeRate"
                            End If

                            ' TotalAmountInHomeCurrency is parsed and stored on its own. Nothing
                            ' here checks it against TotalAmount or ExchangeRate, so the three
                            ' columns hold exactly what the payment carried.
                            If iReceivePayment.TotalAmountInHomeCurrency <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(iReceivePayment.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                sqlCommand &= ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                            End If

                            ' The PaymentMethodRef pair follows the same independent-write rule as
                            ' the other references.
                            If iReceivePayment.PaymentMethodRef_ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_ListID", iReceivePayment.PaymentMethodRef_ListID))
                                sqlCommand &= ",PaymentMethodRef_ListID=:PaymentMethodRef_ListID"
                            End If

                            If iReceivePayment.PaymentMethodRef_FullName <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_FullName", iReceivePayment.PaymentMethodRef_FullName))
                                sqlCommand &= ",PaymentMethodRef_FullName=:PaymentMethodRef_FullName"
                            End If

                            ' Memo is bound whole as text. If it is longer than the column allows,
                            ' ExecuteNonQuery throws, and the Catch logs the complete update text,
                            ' because by then every piece has been appended.
                            If iReceivePayment.Memo <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", iReceivePayment.Memo))
                                sqlCommand &= ",Memo=:Memo"
                            End If

                            ' The DepositToAccountRef pair is written independently too. A payment
                            ' with only the FullName keeps whatever ListID the row already had.
                            If iReceivePayment.DepositToAccountRef_ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_ListID", iReceivePayment.DepositToAccountRef_ListID))
                                sqlCommand &= ",DepositToAccountRef_ListID=:DepositToAccountRef_ListID"
                            End If

                            If iReceivePayment.DepositToAccountRef_FullName <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_FullName", iReceivePayment.DepositToAccountRef_FullName))
                                sqlCommand &= ",DepositToAccountRef_FullName=:DepositToAccountRef_FullName"
                            End If

                            ' UnusedPayment and UnusedCredits are parsed independently with the
                            ' invariant culture. A leading minus is allowed, so "-5.00" binds as
                            ' negative five.
                            If iReceivePayment.UnusedPayment <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnusedPayment", Convert.ToDecimal(iReceivePayment.UnusedPayment, Globalization.CultureInfo.InvariantCulture)))
                                sqlCommand &= ",UnusedPayment=:UnusedPayment"
                            End If

                            If iReceivePayment.UnusedCredits <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnusedCredits", Convert.ToDecimal(iReceivePayment.UnusedCredits, Globalization.CultureInfo.InvariantCulture)))
                                sqlCommand &= ",UnusedCredits=:UnusedCredits"
                            End If

                            ' The card number is bound as the text received, without parsing.
                            ' Leading zeros and any embedded spaces reach the column as they are.
                            If iReceivePayment.CCTII_CreditCardNumber <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardNumber", iReceivePayment.CCTII_CreditCardNumber))
                                sqlCommand &= ",CCTII_CreditCardNumber=:CCTII_CreditCardNumber"
                            End If

                            ' The expiration month is bound as text, so "07" is sent as "07". Any
                            ' conversion to a number is done by Oracle for the column type.
                            If iReceivePayment.CCTII_ExpirationMonth <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationMonth", iReceivePayment.CCTII_ExpirationMonth))
                                sqlCommand &= ",CCTII_ExpirationMonth=:CCTII_ExpirationMonth"
                            End If

                            ' The expiration year is likewise bound as text, unchanged, whether it
                            ' has two digits or four.
                            If iReceivePayment.CCTII_ExpirationYear <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationYear", iReceivePayment.CCTII_ExpirationYear))
                                sqlCommand &= ",CCTII_ExpirationYear=:CCTII_ExpirationYear"
                            End If

                            If iReceivePayment.CCTII_NameOnCard <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_NameOnCard", iReceivePayment.CCTII_NameOnCard))
                                sqlCommand &= ",CCTII_NameOnCard=:CCTII_NameOnCard"
                            End If

                            If iReceivePayment.CCTII_CreditCardAddress <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardAddress", iReceivePayment.CCTII_CreditCardAddress))
                                sqlCommand &= ",CCTII_CreditCardAddress=:CCTII_CreditCardAddress"
                            End If

                            If iReceivePayment.CCTII_CreditCardPostalCode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardPostalCode", iReceivePayment.CCTII_CreditCardPostalCode))
                                sqlCommand &= ",CCTII_CreditCardPostalCode=:CCTII_CreditCardPostalCode"
                            End If

                            If iReceivePayment.CCTII_CommercialCardCode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CommercialCardCode", iReceivePayment.CCTII_CommercialCardCode))
                                sqlCommand &= ",CCTII_CommercialCardCode=:CCTII_CommercialCardCode"
                            End If

                            ' CCTII_TransactionMode and CCTII_CreditCardTxnType are plain text
                            ' values, and nothing here checks them against a set of allowed
                            ' values.
                            If iReceivePayment.CCTII_TransactionMode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_TransactionMode", iReceivePayment.CCTII_TransactionMode))
                                sqlCommand &= ",CCTII_TransactionMode=:CCTII_TransactionMode"
                            End If

                            If iReceivePayment.CCTII_CreditCardTxnType <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardTxnType", iReceivePayment.CCTII_CreditCardTxnType))
                                sqlCommand &= ",CCTII_CreditCardTxnType=:CCTII_CreditCardTxnType"
                            End If

                            ' CCTRI_ResultCode is bound as text even when it holds only digits, so
                            ' "0" reaches Oracle as a one-character string.
                            If iReceivePayment.CCTRI_ResultCode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultCode", iReceivePayment.CCTRI_ResultCode))
                                sqlCommand &= ",CCTRI_ResultCode=:CCTRI_ResultCode"
                            End If

                            If iReceivePayment.CCTRI_ResultMessage <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultMessage", iReceivePayment.CCTRI_ResultMessage))
                                sqlCommand &= ",CCTRI_ResultMessage=:CCTRI_ResultMessage"
                            End If

                            If iReceivePayment.CCTRI_CreditCardTransID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CreditCardTransID", iReceivePayment.CCTRI_CreditCardTransID))
                                sqlCommand &= ",CCTRI_CreditCardTransID=:CCTRI_CreditCardTransID"
                            End If

                            If iReceivePayment.CCTRI_MerchantAccountNumber <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_MerchantAccountNumber", iReceivePayment.CCTRI_MerchantAccountNumber))
                                sqlCommand &= ",CCTRI_MerchantAccountNumber=:CCTRI_MerchantAccountNumber"
                            End If

                            If iReceivePayment.CCTRI_AuthorizationCode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AuthorizationCode", iReceivePayment.CCTRI_AuthorizationCode))
                                sqlCommand &= ",CCTRI_AuthorizationCode=:CCTRI_AuthorizationCode"
                            End If

                            If iReceivePayment.CCTRI_AVSStreet <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSStreet", iReceivePayment.CCTRI_AVSStreet))
                                sqlCommand &= ",CCTRI_AVSStreet=:CCTRI_AVSStreet"
                            End If

                            If iReceivePayment.CCTRI_AVSZip <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSZip", iReceivePayment.CCTRI_AVSZip))
                                sqlCommand &= ",CCTRI_AVSZip=:CCTRI_AVSZip"
                            End If

                            If iReceivePayment.CCTRI_CardSecurityCodeMatch <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CardSecurityCodeMatch", iReceivePayment.CCTRI_CardSecurityCodeMatch))
                                sqlCommand &= ",CCTRI_CardSecurityCodeMatch=:CCTRI_CardSecurityCodeMatch"
                            End If

                            ' CCTRI_ReconBatchID is text, written only when non-empty. Like every
                            ' optional field, on update it keeps the stored value when the payment
                            ' leaves it empty.
                            If iReceivePayment.CCTRI_ReconBatchID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ReconBatchID", iReceivePayment.CCTRI_ReconBatchID))
                                sqlCommand &= ",CCTRI_ReconBatchID=:CCTRI_ReconBatchID"
                            End If

                            If iReceivePayment.CCTRI_PaymentGroupingCode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentGroupingCode", iReceivePayment.CCTRI_PaymentGroupingCode))
                                sqlCommand &= ",CCTRI_PaymentGroupingCode=:CCTRI_PaymentGroupingCode"
                            End If

                            If iReceivePayment.CCTRI_PaymentStatus <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentStatus", iReceivePayment.CCTRI_PaymentStatus))
                                sqlCommand &= ",CCTRI_PaymentStatus=:CCTRI_PaymentStatus"
                            End If

                            If iReceivePayment.CCTRI_TxnAuthorizationTime <> "" Then
                                ' Only this time field is parsed to a date.
                                ' CCTRI_TxnAuthorizationStamp below is passed through as text.
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(iReceivePayment.CCTRI_TxnAuthorizationTime)))
                                sqlCommand &= ",CCTRI_TxnAuthorizationTime=:CCTRI_TxnAuthorizationTime"
                            End If

                            If iReceivePayment.CCTRI_TxnAuthorizationStamp <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationStamp", iReceivePayment.CCTRI_TxnAuthorizationStamp))
                                sqlCommand &= ",CCTRI_TxnAuthorizationStamp=:CCTRI_TxnAuthorizationStamp"
                            End If

                            If iReceivePayment.CCTRI_ClientTransID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ClientTransID", iReceivePayment.CCTRI_ClientTransID))
                                sqlCommand &= ",CCTRI_ClientTransID=:CCTRI_ClientTransID"
                            End If

                            ' ExternalGUID is bound as text with no format check, so a value that
                            ' is not in GUID form is written as given.
                            If iReceivePayment.ExternalGUID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", iReceivePayment.ExternalGUID))
                                sqlCommand &= ",ExternalGUID=:ExternalGUID"
                            End If

                            ' On update an empty custom field keeps the stored value, while on
                            ' insert it leaves the column at its default or NULL. Once a row
                            ' exists, clearing a custom field in the payment does not clear it in
                            ' the table.
                            If iReceivePayment.CustomField1 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", iReceivePayment.CustomField1))
                                sqlCommand &= ",CustomField1=:CustomField1"
                            End If

                            If iReceivePayment.CustomField2 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", iReceivePayment.CustomField2))
                                sqlCommand &= ",CustomField2=:CustomField2"
                            End If

                            If iReceivePayment.CustomField3 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", iReceivePayment.CustomField3))
                                sqlCommand &= ",CustomField3=:CustomField3"
                            End If

                            If iReceivePayment.CustomField4 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", iReceivePayment.CustomField4))
                                sqlCommand &= ",CustomField4=:CustomField4"
                            End If

                            If iReceivePayment.CustomField5 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", iReceivePayment.CustomField5))
                                sqlCommand &= ",CustomField5=:CustomField5"
                            End If

                            If iReceivePayment.CustomField6 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", iReceivePayment.CustomField6))
                                sqlCommand &= ",CustomField6=:CustomField6"
                            End If

                            If iReceivePayment.CustomField7 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", iReceivePayment.CustomField7))
                                sqlCommand &= ",CustomField7=:CustomField7"
                            End If

                            If iReceivePayment.CustomField8 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", iReceivePayment.CustomField8))
                                sqlCommand &= ",CustomField8=:CustomField8"
                            End If

                            If iReceivePayment.CustomField9 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", iReceivePayment.CustomField9))
                                sqlCommand &= ",CustomField9=:CustomField9"
                            End If

                            If iReceivePayment.CustomField10 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", iReceivePayment.CustomField10))
                                sqlCommand &= ",CustomField10=:CustomField10"
                            End If

                            If iReceivePayment.CustomField11 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", iReceivePayment.CustomField11))
                                sqlCommand &= ",CustomField11=:CustomField11"
                            End If

                            If iReceivePayment.CustomField12 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", iReceivePayment.CustomField12))
                                sqlCommand &= ",CustomField12=:CustomField12"
                            End If

                            If iReceivePayment.CustomField13 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", iReceivePayment.CustomField13))
                                sqlCommand &= ",CustomField13=:CustomField13"
                            End If

                            If iReceivePayment.CustomField14 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", iReceivePayment.CustomField14))
                                sqlCommand &= ",CustomField14=:CustomField14"
                            End If

                            ' A new field added to this list needs its Add call and its text piece
                            ' placed together in this stretch before LSData. Otherwise positional
                            ' binding shifts every later value by one.
                            If iReceivePayment.CustomField15 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", iReceivePayment.CustomField15))
                                sqlCommand &= ",CustomField15=:CustomField15"
                            End If

                            ' LSData is bound on every update, whatever the payment holds. Oracle
                            ' stores the empty string as NULL, so each update clears this column.
                            ' The insert below has no LSData column, so a new row gets the
                            ' column's default, or NULL if it has none.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                            sqlCommand &= ",LSData=:LSData"
                            ' Example: a payment with TxnNumber but no TimeCreated builds "UPDATE
                            ' receivepayment Set ,TxnNumber=:TxnNumber,LSData=:LSData", which
                            ' becomes "UPDATE receivepayment Set
                            ' TxnNumber=:TxnNumber,LSData=:LSData". LSData is appended before this
                            ' Replace runs, so even a payment with no non-empty fields gives a
                            ' valid "Set LSData=:LSData".
                            sqlCommand = sqlCommand.Replace("UPDATE receivepayment Set ,", "UPDATE receivepayment Set ")

                            ' UserData is appended after the Replace, so it always follows LSData
                            ' with its own comma. Unlike LSData it is skipped when empty, so an
                            ' update never clears a stored UserData.
                            If iReceivePayment.UserData <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", iReceivePayment.UserData))
                                sqlCommand &= ",UserData=:UserData"
                            End If

                            ' ODP.NET binds parameters by position unless BindByName is set, and
                            ' this command never sets it. The order of Parameters.Add calls must
                            ' therefore match the order in which the placeholders appear in the
                            ' text. TxnID is added last because its placeholder ends the
                            ' statement. Moving an Add without moving its text piece shifts every
                            ' later value into the wrong column.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(iReceivePayment.TxnID, "")))
                            ' The leading space matters: without it the last placeholder and the
                            ' keyword would run together, for example ":UserDataWHERE", and Oracle
                            ' would reject the text.
                            sqlCommand &= " WHERE TxnID=:TxnID"

                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            ' The text is assigned only after every piece has been appended. A
                            ' conversion that throws above leaves this statement unexecuted.
                            .CommandText = sqlCommand
                        End With

                        ' No transaction is begun in this method. The payment row and its later
                        ' child rows are not written as one unit, so this row stays even if its
                        ' child rows fail in the second pass.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' The count rises only when ExecuteNonQuery returns without throwing. It
                        ' counts statements, not rows, since the affected-row count is not read.
                        ' An update that matched nothing still counts.
                        GlobalVariable.gRowsUpdated += 1
                    Else ' Not Found, in insert mode

                        ' Both strings still hold the previous insert's text at this point.
                        ' Without this reset the new statement would list the earlier columns,
                        ' with no parameters bound for them.
                        sqlColumns = ""
                        sqlValues = ""
                        ' The space after the parenthesis appears in the final text. With no
                        ' columns the statement becomes "INSERT INTO receivepayment (  ) VALUES (
                        ' )", which Oracle rejects, and the payment is logged by the Catch.
                        sqlCommand = "INSERT INTO receivepayment ( "
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                        With commandOracle
                            .Parameters.Clear()
                            ' TxnID is the only column added without a leading comma, so it has to
                            ' stay first in both sqlColumns and sqlValues.
                            If iReceivePayment.TxnID <> "" Then
                                ' TxnID is bound only when non-empty, so a payment that reaches
                                ' this branch with an empty or Nothing TxnID is inserted without
                                ' one. The next column added then starts with a comma, which
                                ' TrimStart later removes. Example: only TimeCreated gives
                                ' ",TimeCreated", which becomes "TimeCreated".
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", iReceivePayment.TxnID))
                                sqlColumns = sqlColumns & "TxnID"
                                sqlValues = sqlValues & ":TxnID"
                            End If

                            ' The insert fields follow the order of the update's SET pieces, with
                            ' TxnID moved to the front and no LSData. Each Add call sits next to
                            ' its column and placeholder, which keeps positional binding in step.
                            If iReceivePayment.TimeCreated <> "" Then
                                ' A time that fails to parse throws before the statement runs, so
                                ' no partial row is inserted for this payment.
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(iReceivePayment.TimeCreated)))
                                sqlColumns = sqlColumns & ",TimeCreated"
                                sqlValues = sqlValues & ",:TimeCreated"
                            End If

                            If iReceivePayment.TimeModified <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(iReceivePayment.TimeModified)))
                                sqlColumns = sqlColumns & ",TimeModified"
                                sqlValues = sqlValues & ",:TimeModified"
                            End If

                            If iReceivePayment.EditSequence <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", iReceivePayment.EditSequence))
                                sqlColumns = sqlColumns & ",EditSequence"
                                sqlValues = sqlValues & ",:EditSequence"
                            End If

                            If iReceivePayment.TxnNumber <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", iReceivePayment.TxnNumber))
                                sqlColumns = sqlColumns & ",TxnNumber"
                                sqlValues = sqlValues & ",:TxnNumber"
                            End If

                            If iReceivePayment.CustomerRef_ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", iReceivePayment.CustomerRef_ListID))
                                sqlColumns = sqlColumns & ",CustomerRef_ListID"
                                sqlValues = sqlValues & ",:CustomerRef_ListID"
                            End If

                            If iReceivePayment.CustomerRef_FullName <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", iReceivePayment.CustomerRef_FullName))
                                sqlColumns = sqlColumns & ",CustomerRef_FullName"
                                sqlValues = sqlValues & ",:CustomerRef_FullName"
                            End If

                            If iReceivePayment.ARAccountRef_ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_ListID", iReceivePayment.ARAccountRef_ListID))
                                sqlColumns = sqlColumns & ",ARAccountRef_ListID"
                                sqlValues = sqlValues & ",:ARAccountRef_ListID"
                            End If

                            If iReceivePayment.ARAccountRef_FullName <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_FullName", iReceivePayment.ARAccountRef_FullName))
                                sqlColumns = sqlColumns & ",ARAccountRef_FullName"
                                sqlValues = sqlValues & ",:ARAccountRef_FullName"
                            End If

                            If iReceivePayment.TxnDate <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(iReceivePayment.TxnDate)))
                                sqlColumns = sqlColumns & ",TxnDate"
                                sqlValues = sqlValues & ",:TxnDate"
                            End If

                            If iReceivePayment.RefNumber <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", iReceivePayment.RefNumber))
                                sqlColumns = sqlColumns & ",RefNumber"
                                sqlValues = sqlValues & ",:RefNumber"
                            End If

                            ' The insert parses TotalAmount with the same invariant culture as the
                            ' update, so the same text gives the same stored number in either
                            ' branch.
                            If iReceivePayment.TotalAmount <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(iReceivePayment.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                sqlColumns = sqlColumns & ",TotalAmount"
                                sqlValues = sqlValues & ",:TotalAmount"
                            End If

                            If iReceivePayment.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", iReceivePayment.CurrencyRef_ListID))
                                sqlColumns = sqlColumns & ",CurrencyRef_ListID"
                                sqlValues = sqlValues & ",:CurrencyRef_ListID"
                            End If

                            If iReceivePayment.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", iReceivePayment.CurrencyRef_FullName))
                                sqlColumns = sqlColumns & ",CurrencyRef_FullName"
                                sqlValues = sqlValues & ",:CurrencyRef_FullName"
                            End If

                            If iReceivePayment.ExchangeRate <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(iReceivePayment.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                                sqlColumns = sqlColumns & ",ExchangeRate"
                                sqlValues = sqlValues & ",:ExchangeRate"
                            End If

                            If iReceivePayment.TotalAmountInHomeCurrency <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(iReceivePayment.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                sqlColumns = sqlColumns & ",TotalAmountInHomeCurrency"
                                sqlValues = sqlValues & ",:TotalAmountInHomeCurrency"
                            End If

                            If iReceivePayment.PaymentMethodRef_ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_ListID", iReceivePayment.PaymentMethodRef_ListID))
                                sqlColumns = sqlColumns & ",PaymentMethodRef_ListID"
                                sqlValues = sqlValues & ",:PaymentMethodRef_ListID"
                            End If

                            If iReceivePayment.PaymentMethodRef_FullName <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_FullName", iReceivePayment.PaymentMethodRef_FullName))
                                sqlColumns = sqlColumns & ",PaymentMethodRef_FullName"
                                sqlValues = sqlValues & ",:PaymentMethodRef_FullName"
                            End If

                            If iReceivePayment.Memo <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", iReceivePayment.Memo))
                                sqlColumns = sqlColumns & ",Memo"
                                sqlValues = sqlValues & ",:Memo"
                            End If

                            If iReceivePayment.DepositToAccountRef_ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_ListID", iReceivePayment.DepositToAccountRef_ListID))
                                sqlColumns = sqlColumns & ",DepositToAccountRef_ListID"
                                sqlValues = sqlValues & ",:DepositToAccountRef_ListID"
                            End If

                            If iReceivePayment.DepositToAccountRef_FullName <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_FullName", iReceivePayment.DepositToAccountRef_FullName))
                                sqlColumns = sqlColumns & ",DepositToAccountRef_FullName"
                                sqlValues = sqlValues & ",:DepositToAccountRef_FullName"
                            End If

                            If iReceivePayment.UnusedPayment <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnusedPayment", Convert.ToDecimal(iReceivePayment.UnusedPayment, Globalization.CultureInfo.InvariantCulture)))
                                sqlColumns = sqlColumns & ",UnusedPayment"
                                sqlValues = sqlValues & ",:UnusedPayment"
                            End If

                            If iReceivePayment.UnusedCredits <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnusedCredits", Convert.ToDecimal(iReceivePayment.UnusedCredits, Globalization.CultureInfo.InvariantCulture)))
                                sqlColumns = sqlColumns & ",UnusedCredits"
                                sqlValues = sqlValues & ",:UnusedCredits"
                            End If

                            ' As in the update, the card number is bound as received text, without
                            ' parsing or reformatting.
                            If iReceivePayment.CCTII_CreditCardNumber <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardNumber", iReceivePayment.CCTII_CreditCardNumber))
                                sqlColumns = sqlColumns & ",CCTII_CreditCardNumber"
                                sqlValues = sqlValues & ",:CCTII_CreditCardNumber"
                            End If

                            If iReceivePayment.CCTII_ExpirationMonth <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationMonth", iReceivePayment.CCTII_ExpirationMonth))
                                sqlColumns = sqlColumns & ",CCTII_ExpirationMonth"
                                sqlValues = sqlValues & ",:CCTII_ExpirationMonth"
                            End If

                            If iReceivePayment.CCTII_ExpirationYear <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationYear", iReceivePayment.CCTII_ExpirationYear))
                                sqlColumns = sqlColumns & ",CCTII_ExpirationYear"
                                sqlValues = sqlValues & ",:CCTII_ExpirationYear"
                            End If

                            If iReceivePayment.CCTII_NameOnCard <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_NameOnCard", iReceivePayment.CCTII_NameOnCard))
                                sqlColumns = sqlColumns & ",CCTII_NameOnCard"
                                sqlValues = sqlValues & ",:CCTII_NameOnCard"
                            End If

                            If iReceivePayment.CCTII_CreditCardAddress <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardAddress", iReceivePayment.CCTII_CreditCardAddress))
                                sqlColumns = sqlColumns & ",CCTII_CreditCardAddress"
                                sqlValues = sqlValues & ",:CCTII_CreditCardAddress"
                            End If

                            If iReceivePayment.CCTII_CreditCardPostalCode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardPostalCode", iReceivePayment.CCTII_CreditCardPostalCode))
                                sqlColumns = sqlColumns & ",CCTII_CreditCardPostalCode"
                                sqlValues = sqlValues & ",:CCTII_CreditCardPostalCode"
                            End If

                            If iReceivePayment.CCTII_CommercialCardCode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CommercialCardCode", iReceivePayment.CCTII_CommercialCardCode))
                                sqlColumns = sqlColumns & ",CCTII_CommercialCardCode"
                                sqlValues = sqlValues & ",:CCTII_CommercialCardCode"
                            End If

                            If iReceivePayment.CCTII_TransactionMode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_TransactionMode", iReceivePayment.CCTII_TransactionMode))
                                sqlColumns = sqlColumns & ",CCTII_TransactionMode"
                                sqlValues = sqlValues & ",:CCTII_TransactionMode"
                            End If

                            If iReceivePayment.CCTII_CreditCardTxnType <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardTxnType", iReceivePayment.CCTII_CreditCardTxnType))
                                sqlColumns = sqlColumns & ",CCTII_CreditCardTxnType"
                                sqlValues = sqlValues & ",:CCTII_CreditCardTxnType"
                            End If

                            If iReceivePayment.CCTRI_ResultCode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultCode", iReceivePayment.CCTRI_ResultCode))
                                sqlColumns = sqlColumns & ",CCTRI_ResultCode"
                                sqlValues = sqlValues & ",:CCTRI_ResultCode"
                            End If

                            If iReceivePayment.CCTRI_ResultMessage <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultMessage", iReceivePayment.CCTRI_ResultMessage))
                                sqlColumns = sqlColumns & ",CCTRI_ResultMessage"
                                sqlValues = sqlValues & ",:CCTRI_ResultMessage"
                            End If

                            If iReceivePayment.CCTRI_CreditCardTransID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CreditCardTransID", iReceivePayment.CCTRI_CreditCardTransID))
                                sqlColumns = sqlColumns & ",CCTRI_CreditCardTransID"
                                sqlValues = sqlValues & ",:CCTRI_CreditCardTransID"
                            End If

                            If iReceivePayment.CCTRI_MerchantAccountNumber <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_MerchantAccountNumber", iReceivePayment.CCTRI_MerchantAccountNumber))
                                sqlColumns = sqlColumns & ",CCTRI_MerchantAccountNumber"
                                sqlValues = sqlValues & ",:CCTRI_MerchantAccountNumber"
                            End If

                            If iReceivePayment.CCTRI_AuthorizationCode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AuthorizationCode", iReceivePayment.CCTRI_AuthorizationCode))
                                sqlColumns = sqlColumns & ",CCTRI_AuthorizationCode"
                                sqlValues = sqlValues & ",:CCTRI_AuthorizationCode"
                            End If

                            If iReceivePayment.CCTRI_AVSStreet <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSStreet", iReceivePayment.CCTRI_AVSStreet))
                                sqlColumns = sqlColumns & ",CCTRI_AVSStreet"
                                sqlValues = sqlValues & ",:CCTRI_AVSStreet"
                            End If

                            If iReceivePayment.CCTRI_AVSZip <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSZip", iReceivePayment.CCTRI_AVSZip))
                                sqlColumns = sqlColumns & ",CCTRI_AVSZip"
                                sqlValues = sqlValues & ",:CCTRI_AVSZip"
                            End If

                            If iReceivePayment.CCTRI_CardSecurityCodeMatch <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CardSecurityCodeMatch", iReceivePayment.CCTRI_CardSecurityCodeMatch))
                                sqlColumns = sqlColumns & ",CCTRI_CardSecurityCodeMatch"
                                sqlValues = sqlValues & ",:CCTRI_CardSecurityCodeMatch"
                            End If

                            If iReceivePayment.CCTRI_ReconBatchID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ReconBatchID", iReceivePayment.CCTRI_ReconBatchID))
                                sqlColumns = sqlColumns & ",CCTRI_ReconBatchID"
                                sqlValues = sqlValues & ",:CCTRI_ReconBatchID"
                            End If

                            If iReceivePayment.CCTRI_PaymentGroupingCode <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentGroupingCode", iReceivePayment.CCTRI_PaymentGroupingCode))
                                sqlColumns = sqlColumns & ",CCTRI_PaymentGroupingCode"
                                sqlValues = sqlValues & ",:CCTRI_PaymentGroupingCode"
                            End If

                            If iReceivePayment.CCTRI_PaymentStatus <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentStatus", iReceivePayment.CCTRI_PaymentStatus))
                                sqlColumns = sqlColumns & ",CCTRI_PaymentStatus"
                                sqlValues = sqlValues & ",:CCTRI_PaymentStatus"
                            End If

                            ' CCTRI_TxnAuthorizationTime is again parsed with the current culture,
                            ' so the regional-settings caveat of the other dates applies here as
                            ' well.
                            If iReceivePayment.CCTRI_TxnAuthorizationTime <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(iReceivePayment.CCTRI_TxnAuthorizationTime)))
                                sqlColumns = sqlColumns & ",CCTRI_TxnAuthorizationTime"
                                sqlValues = sqlValues & ",:CCTRI_TxnAuthorizationTime"
                            End If

                            If iReceivePayment.CCTRI_TxnAuthorizationStamp <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationStamp", iReceivePayment.CCTRI_TxnAuthorizationStamp))
                                sqlColumns = sqlColumns & ",CCTRI_TxnAuthorizationStamp"
                                sqlValues = sqlValues & ",:CCTRI_TxnAuthorizationStamp"
                            End If

                            If iReceivePayment.CCTRI_ClientTransID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ClientTransID", iReceivePayment.CCTRI_ClientTransID))
                                sqlColumns = sqlColumns & ",CCTRI_ClientTransID"
                                sqlValues = sqlValues & ",:CCTRI_ClientTransID"
                            End If

                            If iReceivePayment.ExternalGUID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", iReceivePayment.ExternalGUID))
                                sqlColumns = sqlColumns & ",ExternalGUID"
                                sqlValues = sqlValues & ",:ExternalGUID"
                            End If

                            If iReceivePayment.CustomField1 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", iReceivePayment.CustomField1))
                                sqlColumns = sqlColumns & ",CustomField1"
                                sqlValues = sqlValues & ",:CustomField1"
                            End If

                            If iReceivePayment.CustomField2 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", iReceivePayment.CustomField2))
                                sqlColumns = sqlColumns & ",CustomField2"
                                sqlValues = sqlValues & ",:CustomField2"
                            End If

                            If iReceivePayment.CustomField3 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", iReceivePayment.CustomField3))
                                sqlColumns = sqlColumns & ",CustomField3"
                                sqlValues = sqlValues & ",:CustomField3"
                            End If

                            If iReceivePayment.CustomField4 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", iReceivePayment.CustomField4))
                                sqlColumns = sqlColumns & ",CustomField4"
                                sqlValues = sqlValues & ",:CustomField4"
                            End If

                            If iReceivePayment.CustomField5 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", iReceivePayment.CustomField5))
                                sqlColumns = sqlColumns & ",CustomField5"
                                sqlValues = sqlValues & ",:CustomField5"
                            End If

                            If iReceivePayment.CustomField6 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", iReceivePayment.CustomField6))
                                sqlColumns = sqlColumns & ",CustomField6"
                                sqlValues = sqlValues & ",:CustomField6"
                            End If

                            If iReceivePayment.CustomField7 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", iReceivePayment.CustomField7))
                                sqlColumns = sqlColumns & ",CustomField7"
                                sqlValues = sqlValues & ",:CustomField7"
                            End If

                            If iReceivePayment.CustomField8 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", iReceivePayment.CustomField8))
                                sqlColumns = sqlColumns & ",CustomField8"
                                sqlValues = sqlValues & ",:CustomField8"
                            End If

                            If iReceivePayment.CustomField9 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", iReceivePayment.CustomField9))
                                sqlColumns = sqlColumns & ",CustomField9"
                                sqlValues = sqlValues & ",:CustomField9"
                            End If

                            If iReceivePayment.CustomField10 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", iReceivePayment.CustomField10))
                                sqlColumns = sqlColumns & ",CustomField10"
                                sqlValues = sqlValues & ",:CustomField10"
                            End If

                            If iReceivePayment.CustomField11 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", iReceivePayment.CustomField11))
                                sqlColumns = sqlColumns & ",CustomField11"
                                sqlValues = sqlValues & ",:CustomField11"
                            End If

                            If iReceivePayment.CustomField12 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", iReceivePayment.CustomField12))
                                sqlColumns = sqlColumns & ",CustomField12"
                                sqlValues = sqlValues & ",:CustomField12"
                            End If

                            If iReceivePayment.CustomField13 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", iReceivePayment.CustomField13))
                                sqlColumns = sqlColumns & ",CustomField13"
                                sqlValues = sqlValues & ",:CustomField13"
                            End If

                            If iReceivePayment.CustomField14 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", iReceivePayment.CustomField14))
                                sqlColumns = sqlColumns & ",CustomField14"
                                sqlValues = sqlValues & ",:CustomField14"
                            End If

                            If iReceivePayment.CustomField15 <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", iReceivePayment.CustomField15))
                                sqlColumns = sqlColumns & ",CustomField15"
                                sqlValues = sqlValues & ",:CustomField15"
                            End If

                            ' UserData is the last column. TrimStart strips only leading commas,
                            ' so the comma in front of UserData stays when earlier columns exist.
                            If iReceivePayment.UserData <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", iReceivePayment.UserData))
                                sqlColumns = sqlColumns & ",UserData"
                                sqlValues = sqlValues & ",:UserData"
                            End If

                            ' Only non-empty fields become columns; the rest get the column
                            ' default, or NULL. Example: a payment with only TxnID and TimeCreated
                            ' gives "INSERT INTO receivepayment ( TxnID,TimeCreated ) VALUES (
                            ' :TxnID,:TimeCreated )". The parameters were added in the same order
                            ' as the placeholders, which positional binding requires.
                            sqlCommand &= sqlColumns.TrimStart(","c) & " ) VALUES ( " & sqlValues.TrimStart(","c) & " )"

                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = sqlCommand
                        End With

                        ' When the existence check is skipped and countNum is 0, every payment is
                        ' inserted without a lookup. If the table has a unique key on TxnID, an
                        ' existing payment fails here and is logged. Otherwise a second row with
                        ' the same TxnID is added.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' Like gRowsUpdated, this counts executed statements, not rows.
                        GlobalVariable.gRowsAdded += 1
                    End If
                Catch ex As Exception
                    ' commandOracle is shared across statements and across calls. A failure raised
                    ' before this payment's first command is created leaves it pointing at an
                    ' earlier, already disposed command, or at Nothing, which is why it is tested
                    ' first.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    ' The logged text holds placeholders, not values, because the values travel as
                    ' parameters. In the insert path it is still the bare "INSERT INTO
                    ' receivepayment ( " unless the failure came from ExecuteNonQuery itself. In
                    ' the update path it holds the SET pieces appended so far. A Nothing TxnID is
                    ' joined by & as an empty string.
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & iReceivePayment.TxnID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                    ' NewError receives only the table name, a fixed label and the exception
                    ' message. The TxnID and the statement text go only to the log entry above.
                    NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                End Try
            Next
        Finally
        End Try

        ' This Try has no Catch either. An exception outside the per-payment Try ends the child
        ' pass and reaches the caller.
        Try
            ' Child rows are written only when gSupportSubTablesPopulate is set. Without it,
            ' payments are stored with no applied or linked rows.
            If gSupportSubTablesPopulate Then
                'FOR Received payment
                For Each iReceivePayment As ReceivePayment In _receivePaymentList
                    ' appliedToTxnRetList must not be Nothing. This test sits outside the
                    ' per-payment Try, and the enclosing Try has no Catch, so an exception here
                    ' ends the child pass for all remaining payments and reaches the caller. For a
                    ' payment whose list is empty, the Else branch below deletes the
                    ' appliedtotxnret rows already stored under its TxnID.
                    If iReceivePayment.appliedToTxnRetList.Count > 0 Then
                        ' One Try per payment that has applied rows. The applied delete, all
                        ' applied inserts and all linked inserts for that payment are inside it,
                        ' so they stop together on the first failure.
                        Try
                            ' Cancellation is checked once per payment that has applied rows, not
                            ' per child row. Once a payment's child rows have started, that
                            ' payment is finished before the next check. Return leaves the method.
                            If gCancel Then
                                ' The same CancelEvent as in the first pass is raised, so handlers
                                ' cannot tell from the event which pass was stopped. By this point
                                ' the payment pass has already finished.
                                RaiseEvent CancelEvent()
                                Return
                            End If
                            ' This call runs before any insert for this payment. The
                            ' appliedtotxnret and linkedtxnret inserts below never check for rows
                            ' already present.
                            DeleteChildRecordFromDB("appliedtotxnret", iReceivePayment.TxnID)
                            ' This status is raised once per payment that has applied rows, before
                            ' its first applied insert, and it replaces the payment-table message
                            ' from the first pass.
                            RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                            ' Progress here is counted within one payment. The counter restarts at
                            ' 1 for each payment, the total is that payment's applied-row count,
                            ' and gRecordSent is not advanced. Linked rows report no progress.
                            Dim iCount As Long = 0
                            ' The total is read once before the loop. The list is not changed
                            ' inside the loop, so it matches the number of iterations.
                            Dim iTotalAppliedToTxnRetCount As Long = iReceivePayment.appliedToTxnRetList.Count
                            For Each iAppliedToTxnRet As AppliedToTxnRet In iReceivePayment.appliedToTxnRetList
                                iCount += 1
                                ' Example: a payment with 3 applied rows reports 1 of 3, 2 of 3
                                ' and 3 of 3, and the next payment starts again at 1. CInt throws
                                ' an OverflowException for counts beyond the Integer range, and
                                ' the Catch below handles it.
                                RaiseEvent RecordEvent(CInt(iCount), CInt(iTotalAppliedToTxnRetCount))
                                ' These still hold the text of the previous applied or linked
                                ' insert. Clearing them keeps this row's statement free of earlier
                                ' columns.
                                sqlColumns = ""
                                sqlValues = ""
                                ' Restarting sqlCommand here means a failure on this row logs only
                                ' this row's statement, not the previous payment's text.
                                sqlCommand = "INSERT INTO appliedtotxnret ( "
                                commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' This is the AppliedToTxnRet's own TxnID, not the payment's.
                                    ' As the only column without a leading comma, it has to stay
                                    ' first.
                                    If iAppliedToTxnRet.TxnID <> "" Then
                                        ' As in the payment insert, an empty TxnID leaves the
                                        ' column out, and TrimStart removes the comma of the first
                                        ' column that follows.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", iAppliedToTxnRet.TxnID))
                                        sqlColumns = sqlColumns & "TxnID"
                                        sqlValues = sqlValues & ":TxnID"
                                    End If
                                    ' TxnType is bound as text and not checked against any set of
                                    ' values.
                                    If iAppliedToTxnRet.TxnType <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", iAppliedToTxnRet.TxnType))
                                        sqlColumns = sqlColumns & ",TxnType"
                                        sqlValues = sqlValues & ",:TxnType"
                                    End If
                                    If iAppliedToTxnRet.TxnDate <> "" Then
                                        ' The applied row's TxnDate is parsed with the current
                                        ' culture, like the payment's dates. A failed parse ends
                                        ' this payment's child work through the Catch.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(iAppliedToTxnRet.TxnDate)))
                                        sqlColumns = sqlColumns & ",TxnDate"
                                        sqlValues = sqlValues & ",:TxnDate"
                                    End If
                                    If iAppliedToTxnRet.RefNumber <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", iAppliedToTxnRet.RefNumber))
                                        sqlColumns = sqlColumns & ",RefNumber"
                                        sqlValues = sqlValues & ",:RefNumber"
                                    End If
                                    If iAppliedToTxnRet.BalanceRemaining <> "" Then
                                        ' BalanceRemaining and the other amounts below use the
                                        ' invariant parse, so "250.75" gives 250.75 on any
                                        ' machine, and a leading minus is accepted.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BalanceRemaining", Convert.ToDecimal(iAppliedToTxnRet.BalanceRemaining, Globalization.CultureInfo.InvariantCulture)))
                                        sqlColumns = sqlColumns & ",BalanceRemaining"
                                        sqlValues = sqlValues & ",:BalanceRemaining"
                                    End If
                                    If iAppliedToTxnRet.CreditRemaining <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditRemaining", Convert.ToDecimal(iAppliedToTxnRet.CreditRemaining, Globalization.CultureInfo.InvariantCulture)))
                                        sqlColumns = sqlColumns & ",CreditRemaining"
                                        sqlValues = sqlValues & ",:CreditRemaining"
                                    End If
                                    If iAppliedToTxnRet.CreditRemainingInHomeCurrency <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(iAppliedToTxnRet.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                        sqlColumns = sqlColumns & ",CreditRemainingInHomeCurrency"
                                        sqlValues = sqlValues & ",:CreditRemainingInHomeCurrency"
                                    End If
                                    If iAppliedToTxnRet.RefundAmountInHomeCurrency <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefundAmountInHomeCurrency", Convert.ToDecimal(iAppliedToTxnRet.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                        sqlColumns = sqlColumns & ",RefundAmountInHomeCurrency"
                                        sqlValues = sqlValues & ",:RefundAmountInHomeCurrency"
                                    End If
                                    ' Amount is parsed on its own. Nothing here checks it against
                                    ' the payment's TotalAmount or against the sum of the applied
                                    ' rows.
                                    If iAppliedToTxnRet.Amount <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(iAppliedToTxnRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                        sqlColumns = sqlColumns & ",Amount"
                                        sqlValues = sqlValues & ",:Amount"
                                    End If
                                    If iAppliedToTxnRet.DiscountAmount <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAmount", Convert.ToDecimal(iAppliedToTxnRet.DiscountAmount, Globalization.CultureInfo.InvariantCulture)))
                                        sqlColumns = sqlColumns & ",DiscountAmount"
                                        sqlValues = sqlValues & ",:DiscountAmount"
                                    End If
                                    ' The DiscountAccountRef pair is written as given, with each
                                    ' half included only when non-empty. No lookup checks that the
                                    ' two halves match.
                                    If iAppliedToTxnRet.DiscountAccountRef_ListID <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAccountRef_ListID", iAppliedToTxnRet.DiscountAccountRef_ListID))
                                        sqlColumns = sqlColumns & ",DiscountAccountRef_ListID"
                                        sqlValues = sqlValues & ",:DiscountAccountRef_ListID"
                                    End If
                                    If iAppliedToTxnRet.DiscountAccountRef_FullName <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAccountRef_FullName", iAppliedToTxnRet.DiscountAccountRef_FullName))
                                        sqlColumns = sqlColumns & ",DiscountAccountRef_FullName"
                                        sqlValues = sqlValues & ",:DiscountAccountRef_FullName"
                                    End If
                                    ' The DiscountClassRef pair follows the same rule and is the
                                    ' last reference before PARENT_IDKEY and SeqNum.
                                    If iAppliedToTxnRet.DiscountClassRef_ListID <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountClassRef_ListID", iAppliedToTxnRet.DiscountClassRef_ListID))
                                        sqlColumns = sqlColumns & ",DiscountClassRef_ListID"
                                        sqlValues = sqlValues & ",:DiscountClassRef_ListID"
                                    End If
                                    If iAppliedToTxnRet.DiscountClassRef_FullName <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountClassRef_FullName", iAppliedToTxnRet.DiscountClassRef_FullName))
                                        sqlColumns = sqlColumns & ",DiscountClassRef_FullName"
                                        sqlValues = sqlValues & ",:DiscountClassRef_FullName"
                                    End If
                                    ' PARENT_IDKEY is not set here. The row carries whatever value
                                    ' the object already holds, and an empty value leaves the
                                    ' column out.
                                    If iAppliedToTxnRet.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", iAppliedToTxnRet.PARENT_IDKEY))
                                        sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                        sqlValues = sqlValues & ",:PARENT_IDKEY"
                                    End If
                                    ' A SeqNum of -1 means no sequence number and leaves the
                                    ' column out. 0 and every other value are written, bound as
                                    ' the number itself.
                                    If iAppliedToTxnRet.SeqNum <> -1 Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", iAppliedToTxnRet.SeqNum))
                                        sqlColumns = sqlColumns & ",SeqNum"
                                        sqlValues = sqlValues & ",:SeqNum"
                                    End If
                                    ' Example: an applied row with only TxnID, Amount and SeqNum 0
                                    ' gives "INSERT INTO appliedtotxnret ( TxnID,Amount,SeqNum )
                                    ' VALUES ( :TxnID,:Amount,:SeqNum )".
                                    sqlCommand &= sqlColumns.TrimStart(","c) & " ) VALUES ( " & sqlValues.TrimStart(","c) & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlCommand
                                End With

                                ' If this insert succeeds and one of its linked inserts fails,
                                ' this applied row stays without its linked rows, and the later
                                ' applied rows of this payment are not attempted.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()


                                ' This call is keyed by the applied row's own TxnID, not by the
                                ' payment's. It is made once per applied row, after that row's
                                ' insert and before any of its linked rows are inserted.
                                DeleteChildRecordFromDB("linkedtxnret", iAppliedToTxnRet.TxnID)
                                ' An empty linkedTxnList inserts nothing, though the call above
                                ' has still run. A Nothing list throws inside the Try and is
                                ' caught below, which skips the rest of this payment's child rows.
                                For Each iLinkedTxn As LinkedTxn In iAppliedToTxnRet.linkedTxnList
                                    ' These hold the applied row's text at this point. They are
                                    ' cleared so the linked statement lists only its own columns.
                                    sqlColumns = ""
                                    sqlValues = ""
                                    ' Restarting sqlCommand removes the applied row's text, so a
                                    ' failure on a linked insert logs only the linked statement.
                                    sqlCommand = "INSERT INTO linkedtxnret ( "
                                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                                    With commandOracle
                                        .Parameters.Clear()
                                        ' TxnID is again the only column without a leading comma,
                                        ' so it has to stay first.
                                        If iLinkedTxn.TxnID <> "" Then
                                            ' The linked row's own TxnID comes first. When it is
                                            ' empty, TrimStart removes the comma in front of the
                                            ' first column that follows, as in the other inserts.
                                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", iLinkedTxn.TxnID))
                                            sqlColumns = sqlColumns & "TxnID"
                                            sqlValues = sqlValues & ":TxnID"
                                        End If
                                        ' TxnType is bound as text, like its counterpart in
                                        ' appliedtotxnret.
                                        If iLinkedTxn.TxnType <> "" Then
                                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", iLinkedTxn.TxnType))
                                            sqlColumns = sqlColumns & ",TxnType"
                                            sqlValues = sqlValues & ",:TxnType"
                                        End If
                                        If iLinkedTxn.TxnDate <> "" Then
                                            ' The linked TxnDate is parsed with the current
                                            ' culture. A string that does not parse ends this
                                            ' payment's child work.
                                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(iLinkedTxn.TxnDate)))
                                            sqlColumns = sqlColumns & ",TxnDate"
                                            sqlValues = sqlValues & ",:TxnDate"
                                        End If
                                        If iLinkedTxn.RefNumber <> "" Then
                                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", iLinkedTxn.RefNumber))
                                            sqlColumns = sqlColumns & ",RefNumber"
                                            sqlValues = sqlValues & ",:RefNumber"
                                        End If
                                        ' LinkType is bound as text and written only when
                                        ' non-empty.
                                        If iLinkedTxn.LinkType <> "" Then
                                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LinkType", iLinkedTxn.LinkType))
                                            sqlColumns = sqlColumns & ",LinkType"
                                            sqlValues = sqlValues & ",:LinkType"
                                        End If
                                        If iLinkedTxn.Amount <> "" Then
                                            ' The linked Amount uses the invariant parse, so
                                            ' "100.00" binds as 100.00 whatever the machine's
                                            ' culture.
                                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(iLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture)))
                                            sqlColumns = sqlColumns & ",Amount"
                                            sqlValues = sqlValues & ",:Amount"
                                        End If
                                        ' PARENT_IDKEY comes from the linked object as it stands.
                                        ' This method does not fill it from the applied row or the
                                        ' payment.
                                        If iLinkedTxn.PARENT_IDKEY <> "" Then
                                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", iLinkedTxn.PARENT_IDKEY))
                                            sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                            sqlValues = sqlValues & ",:PARENT_IDKEY"
                                        End If
                                        If iLinkedTxn.SeqNum <> -1 Then
                                            ' Here SeqNum is bound as the text of the number,
                                            ' whereas the appliedtotxnret insert binds it as the
                                            ' number itself. As there, -1 leaves the column out.
                                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", iLinkedTxn.SeqNum.ToString))
                                            sqlColumns = sqlColumns & ",SeqNum"
                                            sqlValues = sqlValues & ",:SeqNum"
                                        End If
                                        ' Example: a linked row with only TxnID, LinkType and
                                        ' Amount gives "INSERT INTO linkedtxnret (
                                        ' TxnID,LinkType,Amount ) VALUES (
                                        ' :TxnID,:LinkType,:Amount )". The parameters follow the
                                        ' same order.
                                        sqlCommand &= sqlColumns.TrimStart(","c) & " ) VALUES ( " & sqlValues.TrimStart(","c) & " )"
                                        .Connection = oConnOracle
                                        .CommandType = CommandType.Text
                                        .CommandText = sqlCommand
                                    End With

                                    ' A failure here also ends the enclosing applied loop, because
                                    ' the Try encloses both loops. Linked rows already inserted
                                    ' for this applied row stay in the table.
                                    commandOracle.ExecuteNonQuery()
                                    commandOracle.Dispose()
                                Next 'iLinkedTxn As LinkedTxn In iAppliedToTxnRet.linkedTxnList
                            Next 'iAppliedToTxnRet As AppliedToTxnRet In iReceivePayment.appliedToTxnRetList

                        Catch ex As Exception
                            ' commandOracle is the command that failed when the failure came from
                            ' building or running it. After a failure in the delete call or an
                            ' event handler, it still points at the last command disposed in this
                            ' pass.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            ' A failure in any applied or linked insert ends the child work for
                            ' this payment only. Rows already inserted in this pass are not
                            ' undone, the remaining rows are not attempted, and the loop moves on
                            ' to the next payment. The logged statement is whichever one was being
                            ' built or run when the failure occurred.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & iReceivePayment.TxnID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                            ' As in the first pass, only the exception message reaches NewError.
                            ' The statement text and the payment's TxnID are written only to the
                            ' log entry above.
                            NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' This Else lies outside the per-payment Try, so a failure here ends the
                        ' child pass for all remaining payments and reaches the caller. Only the
                        ' payment's TxnID is passed, so linkedtxnret rows stored under earlier
                        ' applied rows' TxnIDs are not deleted here.
                        DeleteChildRecordFromDB("appliedtotxnret", iReceivePayment.TxnID)
                    End If
                Next 'iReceivePayment As ReceivePayment In _receivePaymentList
            End If 'gSupportSubTablesPopulate
        Finally
        End Try

    End Sub


End Class 'ReceivePayments
