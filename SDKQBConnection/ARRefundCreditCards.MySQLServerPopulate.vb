Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports MySql.Data.MySqlClient


Partial Public Class ARRefundCreditCards
    '=========================================================================
    '   MySQL Server specific
    '=========================================================================
    Private Sub MySQLServerPopulate(ByVal _aRRefundCreditCardtList As List(Of ARRefundCreditCard))
        ' Writes each refund in the list to arrefundcreditcard, updating the row when its TxnID is
        ' already there and inserting it otherwise. A second pass then rewrites the
        ' appliedtotxnret child rows. A failure on one record is logged and collected, and the
        ' loop moves on to the next record. oConnMySQL must already be open, because nothing in
        ' this method opens it.
        Dim sqlcmd As String = ""
        ' Collects the column names of an INSERT statement one field at a time. The parent insert
        ' resets it for each record, and the child pass resets it for each child.
        Dim sqlSubcmd As String = ""
        ' Runs parallel to sqlSubcmd and holds the matching "@Name" placeholders. For a statement
        ' to bind, the two strings must always list the same fields in the same order.
        Dim sqlcmdvalue As String = ""
        ' Holds only the COUNT lookup text. Because the lookup has its own string, sqlcmd keeps
        ' whatever statement was built last, and that is the text the Catch block logs.
        Dim queryString As String = ""
        ' Holds the COUNT(*) result. It is declared outside the loop, so it keeps its value
        ' between records. Under Option Strict Off, the "> 0" test below is late-bound against
        ' whatever ExecuteScalar returned.
        Dim errornum As Object = 0

        Dim errmsg As String = ""

        ' Each record has its own Try, so a bad field or a failed statement skips only that
        ' record.
        For Each cust As ARRefundCreditCard In _aRRefundCreditCardtList

            ' Anything that throws inside this block sends control to this record's Catch: the
            ' lookup, a Parse or Convert call, or ExecuteNonQuery. gRecordSent has already been
            ' incremented by then and stays incremented.
            Try
                ' Cancellation is checked before each record is written. Return also skips the
                ' child-table pass, so no child rows are touched for any record.
                If gCancel = True Then
                    ' The Sub returns nothing, so the caller learns of cancellation only through
                    ' this event.
                    RaiseEvent CancelEvent()
                    ' Rows already written for earlier records stay in the database. Later records
                    ' are neither written nor counted. With 10 records and cancel seen at the
                    ' fourth, gRecordSent has grown by 3.
                    Return
                End If

                ' The same status text is raised once per record, so a listener sees it repeated
                ' as many times as there are records attempted.
                RaiseEvent StatusEvent("Sending to database: ARRefundCreditCard")

                ' This counts attempts, not successes, because it is raised before the write. A
                ' record that fails still advances the progress, for example to 3 of 10.
                gRecordSent = gRecordSent + 1
                ' gtotalRecord is only read here, never set. The reported ratio depends on a value
                ' assigned before this method runs.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only under this condition. When it is skipped,
                ' errornum is left unchanged: it is 0 before the first record, otherwise the count
                ' read for an earlier record. That value alone then picks update or insert.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' TxnID is bound as the @TxnID parameter, so its text travels as a value and
                    ' is not spliced into the SQL string.
                    queryString = "SELECT COUNT(*) FROM arrefundcreditcard WHERE TxnID = @TxnID"
                    ' A new command is created for every record on the shared connection.
                    ' commandMySQL is reused afterwards for the write, so the lookup command must
                    ' be finished before it is replaced.
                    commandMySQL = New MySqlCommand(queryString, oConnMySQL)
                    ' This is the same TxnID value that the UPDATE's WHERE clause later matches.
                    ' The lookup and the update therefore agree on which row is meant.
                    commandMySQL.Parameters.AddWithValue("@TxnID", cust.TxnID)
                    ' For COUNT(*), Connector/NET returns a 64-bit integer, so any number of
                    ' matching rows above zero selects the update path.
                    errornum = commandMySQL.ExecuteScalar()
                    ' The lookup command is disposed as soon as the scalar is read. The write
                    ' below assigns a new command to the same variable.
                    commandMySQL.Dispose()
                End If


                ' Update and insert build their statements the same way: a field goes in only when
                ' its string is non-empty.
                If errornum > 0 Then
                    '   update
                    sqlcmd = "UPDATE arrefundcreditcard Set "
                    ' A fresh command is built for the update. Its parameters and text are added
                    ' inside the With block, and the connection is attached only at the end.
                    commandMySQL = New MySqlCommand

                    With commandMySQL
                        ' The collection of a new command is already empty. The Clear call leaves
                        ' it so, and no parameter from an earlier record can reach this statement.
                        .Parameters.Clear()

                        ' An empty string means "not supplied". On update the column keeps its
                        ' stored value, so a value can never be cleared to empty through this
                        ' path.
                        If cust.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text that does
                            ' not parse throws, the Catch below logs it, and the record is
                            ' skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(cust.TimeCreated))
                            ' TimeCreated is the only SET item written without a leading comma.
                            ' When TimeCreated is empty, the first item appended starts with a
                            ' comma, and the Replace before CommandText removes it.
                            sqlcmd = sqlcmd & "TimeCreated =@TimeCreated"
                        End If
                        If cust.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(cust.TimeModified))
                            ' With TimeCreated and TimeModified both set, the text so far reads
                            ' "UPDATE arrefundcreditcard Set TimeCreated
                            ' =@TimeCreated,TimeModified=@TimeModified".
                            sqlcmd = sqlcmd & ",TimeModified=@TimeModified"
                        End If
                        If cust.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", cust.EditSequence)
                            ' EditSequence is passed through as text with no conversion, so its
                            ' stored form is exactly the string read from the record.
                            sqlcmd = sqlcmd & ",EditSequence=@EditSequence"
                        End If
                        If cust.TxnNumber <> "" Then
                            ' Integer.Parse throws on non-digits and on values above
                            ' 2,147,483,647. Either case lands in the Catch and the record is not
                            ' written.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(cust.TxnNumber))
                            ' Only TxnNumber's text is parsed here. The number then goes to MySQL
                            ' as an Int32 parameter, not as a string.
                            sqlcmd = sqlcmd & ",TxnNumber=@TxnNumber"
                        End If
                        If cust.CustomerRef_ListID <> "" Then
                            ' List IDs and full names are bound as strings unchanged. A ListID and
                            ' its FullName are tested separately, so either one can be written
                            ' without the other.
                            .Parameters.AddWithValue("@CustomerRef_ListID", cust.CustomerRef_ListID)
                            sqlcmd = sqlcmd & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If cust.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", cust.CustomerRef_FullName)
                            sqlcmd = sqlcmd & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If cust.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", cust.RefundFromAccountRef_ListID)
                            sqlcmd = sqlcmd & ",RefundFromAccountRef_ListID=@RefundFromAccountRef_ListID"
                        End If
                        If cust.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", cust.RefundFromAccountRef_FullName)
                            sqlcmd = sqlcmd & ",RefundFromAccountRef_FullName=@RefundFromAccountRef_FullName"
                        End If
                        If cust.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", cust.ARAccountRef_ListID)
                            sqlcmd = sqlcmd & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If
                        If cust.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", cust.ARAccountRef_FullName)
                            sqlcmd = sqlcmd & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If
                        If cust.TxnDate <> "" Then
                            ' TxnDate goes through the same culture-dependent Convert.ToDateTime
                            ' as the time stamps. A date that fails to parse skips the whole
                            ' record, not just this column.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(cust.TxnDate))
                            sqlcmd = sqlcmd & ",TxnDate=@TxnDate"
                        End If
                        If cust.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", cust.RefNumber)
                            sqlcmd = sqlcmd & ",RefNumber=@RefNumber"
                        End If
                        If cust.TotalAmount <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so the dot decimal
                            ' separator in the source text reads the same on any machine.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(cust.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            ' Convert.ToDecimal with a provider parses with number style Number,
                            ' which accepts a leading sign and group separators. For example,
                            ' "-1,234.50" becomes -1234.50.
                            sqlcmd = sqlcmd & ",TotalAmount=@TotalAmount"
                        End If
                        If cust.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", cust.Address_Addr1)
                            ' The address lines are bound as plain strings. An Addr2 that is set
                            ' while Addr1 is empty still writes only Addr2 and leaves Addr1 with
                            ' its stored value.
                            sqlcmd = sqlcmd & ",Address_Addr1=@Address_Addr1"
                        End If
                        If cust.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", cust.Address_Addr2)
                            sqlcmd = sqlcmd & ",Address_Addr2=@Address_Addr2"
                        End If
                        If cust.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", cust.Address_Addr3)
                            sqlcmd = sqlcmd & ",Address_Addr3=@Address_Addr3"
                        End If
                        If cust.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", cust.Address_Addr4)
                            sqlcmd = sqlcmd & ",Address_Addr4=@Address_Addr4"
                        End If
                        If cust.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", cust.Address_Addr5)
                            sqlcmd = sqlcmd & ",Address_Addr5=@Address_Addr5"
                        End If
                        If cust.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", cust.Address_City)
                            sqlcmd = sqlcmd & ",Address_City=@Address_City"
                        End If
                        If cust.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", cust.Address_State)
                            sqlcmd = sqlcmd & ",Address_State=@Address_State"
                        End If
                        If cust.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", cust.Address_PostalCode)
                            sqlcmd = sqlcmd & ",Address_PostalCode=@Address_PostalCode"
                        End If
                        If cust.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", cust.Address_Country)
                            sqlcmd = sqlcmd & ",Address_Country=@Address_Country"
                        End If
                        If cust.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", cust.Address_Note)
                            sqlcmd = sqlcmd & ",Address_Note=@Address_Note"
                        End If
                        If cust.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", cust.PaymentMethodRef_ListID)
                            sqlcmd = sqlcmd & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If
                        If cust.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", cust.PaymentMethodRef_FullName)
                            sqlcmd = sqlcmd & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If
                        If cust.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", cust.Memo)
                            sqlcmd = sqlcmd & ",Memo=@Memo"
                        End If
                        If cust.CCTII_CreditCardNumber <> "" Then
                            ' The card number is bound as a string parameter exactly as it appears
                            ' on the record, with no change to its text.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", cust.CCTII_CreditCardNumber)
                            sqlcmd = sqlcmd & ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        If cust.CCTII_ExpirationMonth <> "" Then
                            ' Expiration month and year are sent as integers, so a value such as
                            ' "07" is stored as 7.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(cust.CCTII_ExpirationMonth))
                            ' The same Integer.Parse rule covers ResultCode, PaymentGroupingCode
                            ' and TxnAuthorizationStamp below: surrounding whitespace is accepted,
                            ' and "12a" throws and skips the record.
                            sqlcmd = sqlcmd & ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        If cust.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(cust.CCTII_ExpirationYear))
                            sqlcmd = sqlcmd & ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If cust.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", cust.CCTII_NameOnCard)
                            sqlcmd = sqlcmd & ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If cust.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", cust.CCTII_CreditCardAddress)
                            sqlcmd = sqlcmd & ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If cust.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", cust.CCTII_CreditCardPostalCode)
                            sqlcmd = sqlcmd & ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If cust.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", cust.CCTII_CommercialCardCode)
                            sqlcmd = sqlcmd & ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If cust.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", cust.CCTII_TransactionMode)
                            sqlcmd = sqlcmd & ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If cust.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", cust.CCTII_CreditCardTxnType)
                            sqlcmd = sqlcmd & ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        If cust.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(cust.CCTRI_ResultCode))
                            ' ResultCode is parsed to Int32 before binding. A non-numeric result
                            ' code makes the whole update fail in the Catch, even when every other
                            ' field is valid.
                            sqlcmd = sqlcmd & ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If cust.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", cust.CCTRI_ResultMessage)
                            sqlcmd = sqlcmd & ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If cust.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", cust.CCTRI_CreditCardTransID)
                            sqlcmd = sqlcmd & ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If cust.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", cust.CCTRI_MerchantAccountNumber)
                            sqlcmd = sqlcmd & ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If cust.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", cust.CCTRI_AuthorizationCode)
                            sqlcmd = sqlcmd & ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If cust.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", cust.CCTRI_AVSStreet)
                            sqlcmd = sqlcmd & ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If cust.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", cust.CCTRI_AVSZip)
                            sqlcmd = sqlcmd & ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If cust.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", cust.CCTRI_CardSecurityCodeMatch)
                            sqlcmd = sqlcmd & ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If cust.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", cust.CCTRI_ReconBatchID)
                            sqlcmd = sqlcmd & ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        If cust.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(cust.CCTRI_PaymentGroupingCode))
                            sqlcmd = sqlcmd & ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If cust.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", cust.CCTRI_PaymentStatus)
                            sqlcmd = sqlcmd & ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        If cust.CCTRI_TxnAuthorizationTime <> "" Then
                            ' The authorization time is parsed by Convert.ToDateTime with the
                            ' current culture, the same as the other date columns in this
                            ' statement.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(cust.CCTRI_TxnAuthorizationTime))
                            sqlcmd = sqlcmd & ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If cust.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' The authorization stamp is bound as Int32. Numeric text outside the
                            ' Int32 range throws here, as described for TxnNumber.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(cust.CCTRI_TxnAuthorizationStamp))
                            sqlcmd = sqlcmd & ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If cust.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", cust.CCTRI_ClientTransID)
                            sqlcmd = sqlcmd & ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        If cust.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency total and the exchange rate use the same
                            ' invariant-culture decimal parse as TotalAmount. "0.85" therefore
                            ' reads as 0.85 under any locale.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(cust.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlcmd = sqlcmd & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If cust.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(cust.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlcmd = sqlcmd & ",ExchangeRate=@ExchangeRate"
                        End If
                        If cust.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", cust.CurrencyRef_ListID)
                            sqlcmd = sqlcmd & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If cust.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", cust.CurrencyRef_FullName)
                            sqlcmd = sqlcmd & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If cust.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", cust.ExternalGUID)
                            ' ExternalGUID is bound as text. It is not parsed as a Guid, so its
                            ' format is not checked here.
                            sqlcmd = sqlcmd & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' LSData is always written as an empty string on update, even when no
                        ' other field was supplied. The insert path does not set it at all.
                        .Parameters.AddWithValue("@LSData", "")

                        ' LSData always adds ",LSData=@LSData", so the SET list is never empty.
                        ' With every optional field blank, the text is "UPDATE arrefundcreditcard
                        ' Set ,LSData=@LSData WHERE TxnID=@TxnID", and the Replace turns it into
                        ' "Set LSData=@LSData".
                        sqlcmd = sqlcmd & ",LSData=@LSData"

                        If cust.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", cust.UserData)
                            ' UserData comes after LSData and is skipped when blank, so stored
                            ' user data is not overwritten by an empty value.
                            sqlcmd = sqlcmd & ",UserData=@UserData"
                        End If

                        ' TxnID is the match key, the same value the COUNT lookup used. It is the
                        ' last clause appended, after every SET item.
                        .Parameters.AddWithValue("@TxnID", If(cust.TxnID, ""))
                        ' The WHERE clause matches on TxnID alone. If the table held several rows
                        ' with this TxnID, each of them would receive the same SET values.
                        sqlcmd = sqlcmd & " WHERE TxnID=@TxnID"

                        ' The connection is attached after the text and parameters are built. It
                        ' is the same open oConnMySQL used by the lookup.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' Replace is case-sensitive and matches the exact "Set ," produced when
                        ' TimeCreated is missing. For example, "Set ,TimeModified=@TimeModified"
                        ' becomes "Set TimeModified=@TimeModified". If TimeCreated is present, the
                        ' text has no "Set ," and nothing changes.
                        sqlcmd = sqlcmd.Replace("Set ,", "Set ")
                        .CommandText = sqlcmd
                    End With

                    ' The counters below move only after the statement succeeds. A failed update
                    ' or insert is therefore counted in gRecordSent but not in gRowsUpdated or
                    ' gRowsAdded.
                    commandMySQL.ExecuteNonQuery()
                    ' The count rises once per statement executed. The affected-row count from
                    ' ExecuteNonQuery is discarded, so an update that matched no row is still
                    ' counted here.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    '   insert
                    sqlSubcmd = ""
                    ' The column and value strings are shared across iterations, so they must be
                    ' reset before each record.
                    sqlcmdvalue = ""

                    ' The spaces inside "( " and " )" are whitespace to MySQL and do not change
                    ' the parsed statement.
                    sqlcmd = "INSERT INTO arrefundcreditcard ( "

                    ' The parameter types come from the .NET values passed to AddWithValue. The
                    ' Convert and Parse calls therefore decide whether MySQL receives a date, a
                    ' decimal, an integer or text.
                    commandMySQL = New MySqlCommand

                    With commandMySQL
                        ' The collection of the new command starts empty. Every parameter added
                        ' below therefore belongs to this record alone.
                        .Parameters.Clear()
                        ' TxnID goes first without a comma, and every later field is prefixed with
                        ' one. The column list and the placeholder list are built in the same
                        ' order, so the nth name pairs with the nth placeholder. A new field must
                        ' be added to both lists at the same point.
                        If cust.TxnID <> "" Then
                            ' TxnID is added first without a comma. Each later block prepends one,
                            ' so the column list reads "TxnID,TimeCreated,...".
                            .Parameters.AddWithValue("@TxnID", cust.TxnID)
                            sqlSubcmd = sqlSubcmd & "TxnID"
                            ' The placeholder string grows in step with sqlSubcmd. After this
                            ' block, both hold a single entry: "TxnID" and "@TxnID".
                            sqlcmdvalue = sqlcmdvalue & "@TxnID"
                        End If
                        If cust.TimeCreated <> "" Then
                            ' The insert parses dates the same way as the update, so a record that
                            ' fails on update would also fail on insert.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(cust.TimeCreated))
                            sqlSubcmd = sqlSubcmd & ",TimeCreated"
                            sqlcmdvalue = sqlcmdvalue & ",@TimeCreated"
                        End If
                        If cust.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(cust.TimeModified))
                            sqlSubcmd = sqlSubcmd & ",TimeModified"
                            sqlcmdvalue = sqlcmdvalue & ",@TimeModified"
                        End If
                        If cust.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", cust.EditSequence)
                            sqlSubcmd = sqlSubcmd & ",EditSequence"
                            sqlcmdvalue = sqlcmdvalue & ",@EditSequence"
                        End If
                        If cust.TxnNumber <> "" Then
                            ' TxnNumber is bound as Int32 on insert too. "000123" is therefore
                            ' stored as 123, without leading zeros.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(cust.TxnNumber))
                            sqlSubcmd = sqlSubcmd & ",TxnNumber"
                            sqlcmdvalue = sqlcmdvalue & ",@TxnNumber"
                        End If
                        If cust.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", cust.CustomerRef_ListID)
                            sqlSubcmd = sqlSubcmd & ",CustomerRef_ListID"
                            sqlcmdvalue = sqlcmdvalue & ",@CustomerRef_ListID"
                        End If
                        If cust.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", cust.CustomerRef_FullName)
                            sqlSubcmd = sqlSubcmd & ",CustomerRef_FullName"
                            sqlcmdvalue = sqlcmdvalue & ",@CustomerRef_FullName"
                        End If
                        If cust.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", cust.RefundFromAccountRef_ListID)
                            sqlSubcmd = sqlSubcmd & ",RefundFromAccountRef_ListID"
                            sqlcmdvalue = sqlcmdvalue & ",@RefundFromAccountRef_ListID"
                        End If
                        If cust.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", cust.RefundFromAccountRef_FullName)
                            sqlSubcmd = sqlSubcmd & ",RefundFromAccountRef_FullName"
                            sqlcmdvalue = sqlcmdvalue & ",@RefundFromAccountRef_FullName"
                        End If
                        If cust.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", cust.ARAccountRef_ListID)
                            sqlSubcmd = sqlSubcmd & ",ARAccountRef_ListID"
                            sqlcmdvalue = sqlcmdvalue & ",@ARAccountRef_ListID"
                        End If
                        If cust.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", cust.ARAccountRef_FullName)
                            sqlSubcmd = sqlSubcmd & ",ARAccountRef_FullName"
                            sqlcmdvalue = sqlcmdvalue & ",@ARAccountRef_FullName"
                        End If
                        If cust.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(cust.TxnDate))
                            sqlSubcmd = sqlSubcmd & ",TxnDate"
                            sqlcmdvalue = sqlcmdvalue & ",@TxnDate"
                        End If
                        If cust.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", cust.RefNumber)
                            sqlSubcmd = sqlSubcmd & ",RefNumber"
                            sqlcmdvalue = sqlcmdvalue & ",@RefNumber"
                        End If
                        If cust.TotalAmount <> "" Then
                            ' The decimal parse here matches the update path. "12.5" is bound as
                            ' 12.5 whether the record is inserted or updated.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(cust.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sqlSubcmd = sqlSubcmd & ",TotalAmount"
                            sqlcmdvalue = sqlcmdvalue & ",@TotalAmount"
                        End If
                        If cust.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", cust.Address_Addr1)
                            sqlSubcmd = sqlSubcmd & ",Address_Addr1"
                            sqlcmdvalue = sqlcmdvalue & ",@Address_Addr1"
                        End If
                        If cust.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", cust.Address_Addr2)
                            sqlSubcmd = sqlSubcmd & ",Address_Addr2"
                            sqlcmdvalue = sqlcmdvalue & ",@Address_Addr2"
                        End If
                        If cust.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", cust.Address_Addr3)
                            sqlSubcmd = sqlSubcmd & ",Address_Addr3"
                            sqlcmdvalue = sqlcmdvalue & ",@Address_Addr3"
                        End If
                        If cust.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", cust.Address_Addr4)
                            sqlSubcmd = sqlSubcmd & ",Address_Addr4"
                            sqlcmdvalue = sqlcmdvalue & ",@Address_Addr4"
                        End If
                        If cust.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", cust.Address_Addr5)
                            sqlSubcmd = sqlSubcmd & ",Address_Addr5"
                            sqlcmdvalue = sqlcmdvalue & ",@Address_Addr5"
                        End If
                        If cust.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", cust.Address_City)
                            sqlSubcmd = sqlSubcmd & ",Address_City"
                            sqlcmdvalue = sqlcmdvalue & ",@Address_City"
                        End If
                        If cust.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", cust.Address_State)
                            sqlSubcmd = sqlSubcmd & ",Address_State"
                            sqlcmdvalue = sqlcmdvalue & ",@Address_State"
                        End If
                        If cust.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", cust.Address_PostalCode)
                            sqlSubcmd = sqlSubcmd & ",Address_PostalCode"
                            sqlcmdvalue = sqlcmdvalue & ",@Address_PostalCode"
                        End If
                        If cust.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", cust.Address_Country)
                            sqlSubcmd = sqlSubcmd & ",Address_Country"
                            sqlcmdvalue = sqlcmdvalue & ",@Address_Country"
                        End If
                        If cust.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", cust.Address_Note)
                            sqlSubcmd = sqlSubcmd & ",Address_Note"
                            sqlcmdvalue = sqlcmdvalue & ",@Address_Note"
                        End If
                        If cust.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", cust.PaymentMethodRef_ListID)
                            sqlSubcmd = sqlSubcmd & ",PaymentMethodRef_ListID"
                            sqlcmdvalue = sqlcmdvalue & ",@PaymentMethodRef_ListID"
                        End If
                        If cust.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", cust.PaymentMethodRef_FullName)
                            sqlSubcmd = sqlSubcmd & ",PaymentMethodRef_FullName"
                            sqlcmdvalue = sqlcmdvalue & ",@PaymentMethodRef_FullName"
                        End If
                        If cust.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", cust.Memo)
                            sqlSubcmd = sqlSubcmd & ",Memo"
                            sqlcmdvalue = sqlcmdvalue & ",@Memo"
                        End If
                        If cust.CCTII_CreditCardNumber <> "" Then
                            ' As on update, the card number is bound as a string with no change to
                            ' its text.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", cust.CCTII_CreditCardNumber)
                            sqlSubcmd = sqlSubcmd & ",CCTII_CreditCardNumber"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTII_CreditCardNumber"
                        End If
                        If cust.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(cust.CCTII_ExpirationMonth))
                            sqlSubcmd = sqlSubcmd & ",CCTII_ExpirationMonth"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTII_ExpirationMonth"
                        End If
                        If cust.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(cust.CCTII_ExpirationYear))
                            sqlSubcmd = sqlSubcmd & ",CCTII_ExpirationYear"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTII_ExpirationYear"
                        End If
                        If cust.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", cust.CCTII_NameOnCard)
                            sqlSubcmd = sqlSubcmd & ",CCTII_NameOnCard"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTII_NameOnCard"
                        End If
                        If cust.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", cust.CCTII_CreditCardAddress)
                            sqlSubcmd = sqlSubcmd & ",CCTII_CreditCardAddress"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTII_CreditCardAddress"
                        End If
                        If cust.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", cust.CCTII_CreditCardPostalCode)
                            sqlSubcmd = sqlSubcmd & ",CCTII_CreditCardPostalCode"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTII_CreditCardPostalCode"
                        End If
                        If cust.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", cust.CCTII_CommercialCardCode)
                            sqlSubcmd = sqlSubcmd & ",CCTII_CommercialCardCode"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTII_CommercialCardCode"
                        End If
                        If cust.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", cust.CCTII_TransactionMode)
                            sqlSubcmd = sqlSubcmd & ",CCTII_TransactionMode"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTII_TransactionMode"
                        End If
                        If cust.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", cust.CCTII_CreditCardTxnType)
                            sqlSubcmd = sqlSubcmd & ",CCTII_CreditCardTxnType"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTII_CreditCardTxnType"
                        End If
                        If cust.CCTRI_ResultCode <> "" Then
                            ' ResultCode is parsed to Int32 on insert as well. Non-numeric text
                            ' fails the record before the statement is sent.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(cust.CCTRI_ResultCode))
                            sqlSubcmd = sqlSubcmd & ",CCTRI_ResultCode"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_ResultCode"
                        End If
                        If cust.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", cust.CCTRI_ResultMessage)
                            sqlSubcmd = sqlSubcmd & ",CCTRI_ResultMessage"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_ResultMessage"
                        End If
                        If cust.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", cust.CCTRI_CreditCardTransID)
                            sqlSubcmd = sqlSubcmd & ",CCTRI_CreditCardTransID"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_CreditCardTransID"
                        End If
                        If cust.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", cust.CCTRI_MerchantAccountNumber)
                            sqlSubcmd = sqlSubcmd & ",CCTRI_MerchantAccountNumber"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_MerchantAccountNumber"
                        End If
                        If cust.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", cust.CCTRI_AuthorizationCode)
                            sqlSubcmd = sqlSubcmd & ",CCTRI_AuthorizationCode"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_AuthorizationCode"
                        End If
                        If cust.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", cust.CCTRI_AVSStreet)
                            sqlSubcmd = sqlSubcmd & ",CCTRI_AVSStreet"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_AVSStreet"
                        End If
                        If cust.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", cust.CCTRI_AVSZip)
                            sqlSubcmd = sqlSubcmd & ",CCTRI_AVSZip"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_AVSZip"
                        End If
                        If cust.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", cust.CCTRI_CardSecurityCodeMatch)
                            sqlSubcmd = sqlSubcmd & ",CCTRI_CardSecurityCodeMatch"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If cust.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", cust.CCTRI_ReconBatchID)
                            sqlSubcmd = sqlSubcmd & ",CCTRI_ReconBatchID"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_ReconBatchID"
                        End If
                        If cust.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(cust.CCTRI_PaymentGroupingCode))
                            sqlSubcmd = sqlSubcmd & ",CCTRI_PaymentGroupingCode"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_PaymentGroupingCode"
                        End If
                        If cust.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", cust.CCTRI_PaymentStatus)
                            sqlSubcmd = sqlSubcmd & ",CCTRI_PaymentStatus"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_PaymentStatus"
                        End If
                        If cust.CCTRI_TxnAuthorizationTime <> "" Then
                            ' This uses the same culture-dependent date parse as the other time
                            ' columns in this insert.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(cust.CCTRI_TxnAuthorizationTime))
                            sqlSubcmd = sqlSubcmd & ",CCTRI_TxnAuthorizationTime"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If cust.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(cust.CCTRI_TxnAuthorizationStamp))
                            sqlSubcmd = sqlSubcmd & ",CCTRI_TxnAuthorizationStamp"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If cust.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", cust.CCTRI_ClientTransID)
                            sqlSubcmd = sqlSubcmd & ",CCTRI_ClientTransID"
                            sqlcmdvalue = sqlcmdvalue & ",@CCTRI_ClientTransID"
                        End If
                        If cust.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(cust.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlSubcmd = sqlSubcmd & ",TotalAmountInHomeCurrency"
                            sqlcmdvalue = sqlcmdvalue & ",@TotalAmountInHomeCurrency"
                        End If
                        If cust.ExchangeRate <> "" Then
                            ' The exchange rate uses an invariant-culture decimal parse, so
                            ' "1.3250" keeps all four decimal places when bound.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(cust.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlSubcmd = sqlSubcmd & ",ExchangeRate"
                            sqlcmdvalue = sqlcmdvalue & ",@ExchangeRate"
                        End If
                        If cust.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", cust.CurrencyRef_ListID)
                            sqlSubcmd = sqlSubcmd & ",CurrencyRef_ListID"
                            sqlcmdvalue = sqlcmdvalue & ",@CurrencyRef_ListID"
                        End If
                        If cust.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", cust.CurrencyRef_FullName)
                            sqlSubcmd = sqlSubcmd & ",CurrencyRef_FullName"
                            sqlcmdvalue = sqlcmdvalue & ",@CurrencyRef_FullName"
                        End If
                        If cust.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", cust.ExternalGUID)
                            sqlSubcmd = sqlSubcmd & ",ExternalGUID"
                            sqlcmdvalue = sqlcmdvalue & ",@ExternalGUID"
                        End If

                        If cust.UserData <> "" Then
                            ' UserData is the last optional column. When it is blank, the list
                            ' simply ends with whichever earlier field was set last.
                            .Parameters.AddWithValue("@UserData", cust.UserData)
                            sqlSubcmd = sqlSubcmd & ",UserData"
                            sqlcmdvalue = sqlcmdvalue & ",@UserData"
                        End If


                        ' For example, with only TxnID and TimeCreated set, this gives "INSERT
                        ' INTO arrefundcreditcard ( TxnID,TimeCreated ) VALUES (
                        ' @TxnID,@TimeCreated )". Columns left out take the table's defaults.
                        sqlcmd = sqlcmd & sqlSubcmd & " ) VALUES ( " & sqlcmdvalue & " )"

                        ' The insert uses the same shared open connection as the lookup and the
                        ' update.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only after both lists are complete. Appending to
                        ' either list after this point would leave the executed statement
                        ' unchanged.
                        .CommandText = sqlcmd
                    End With

                    ' Executing with the parameters collected above binds each "@Name" in the
                    ' VALUES list to the value added under that name.
                    commandMySQL.ExecuteNonQuery()
                    ' Like gRowsUpdated, this counts statements executed, not the affected-row
                    ' count reported by the server.
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The variable may hold the lookup command, the update command or the insert
                ' command, depending on where the exception was raised. Only that one object is
                ' disposed here.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The logged text carries the statement with its placeholders, not the parameter
                ' values. If the COUNT lookup itself threw, sqlcmd still holds the statement built
                ' for an earlier record.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & cust.TxnID & ". " & sqlcmd & " " & ex.Message, gMyName, False)
                ' NewError records the failure, and the loop continues with the next record rather
                ' than stopping.
                NewError(TableNameQB, "Populating MySQL server", ex.Message, cust.TxnID, Nothing)
            End Try
        Next
        'Lets update the sub table
        For Each cust As ARRefundCreditCard In _aRRefundCreditCardtList
            ' The child pass starts only after every parent has been attempted. It runs for each
            ' record whether or not that record's own write succeeded.
            If gSupportSubTablesPopulate Then
                ' Records with no children only get the delete in the Else branch, so any child
                ' rows already stored for them are removed.
                If cust.appliedToTxnRetList.Count > 0 Then

                    ' Cancellation is checked once per parent here, not per child. Parents are
                    ' already written at this point, and the remaining parents keep their old
                    ' child rows.
                    If gCancel = True Then
                        ' The parent pass has already finished. The event is raised and the Sub
                        ' then returns without touching the child rows of the current or any later
                        ' parent.
                        RaiseEvent CancelEvent()
                        ' Child rows of earlier parents in this pass are already replaced. Rows of
                        ' the current and later parents keep their previous contents.
                        Return
                    End If

                    ' Existing child rows are cleared first, so the inserts below replace the set
                    ' instead of adding duplicates on a rerun. If one insert then fails, the
                    ' stored set is one row short.
                    DeleteChildRecordFromDB("appliedtotxnret", cust.TxnID)

                    ' The status is raised once per parent that has children, before its first
                    ' child insert.
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")

                    ' Progress restarts for each parent and counts that parent's children only.
                    ' The second of three children reports 2 of 3.
                    Dim progress As Long = 0
                    ' total is the child count at this moment. A parent with 3 children reports 1
                    ' of 3, 2 of 3 and 3 of 3.
                    Dim total As Long = cust.appliedToTxnRetList.Count

                    ' Children are inserted in list order. Each insert depends only on that
                    ' child's own fields.
                    For Each appliedToTxnChild As AppliedToTxnRet In cust.appliedToTxnRetList
                        ' Each child has its own Try, so a bad child stops only its own insert.
                        Try
                            ' progress advances before the insert runs, so a failing child is
                            ' still counted in the progress shown.
                            progress = progress + 1
                            ' RecordEvent here carries per-parent child numbers, not the overall
                            ' record count sent earlier in the parent pass.
                            RaiseEvent RecordEvent(progress, total)
                            ' These strings are shared with the parent pass and across children,
                            ' so they are reset for every child.
                            sqlSubcmd = ""
                            sqlcmdvalue = ""
                            ' Only inserts are issued for children. Any earlier rows for this
                            ' parent were removed by the delete above, so no update path is
                            ' needed.
                            sqlcmd = "INSERT INTO appliedtotxnret ( "

                            ' Each child gets a new command object, assigned to the same
                            ' commandMySQL variable used by the parent pass.
                            commandMySQL = New MySqlCommand

                            With commandMySQL
                                ' The collection is empty on the new command, so parameters from
                                ' an earlier child cannot be carried into this insert.
                                .Parameters.Clear()

                                ' The same comma rule applies as for the parent: TxnID is first
                                ' without a comma, and every later column and placeholder starts
                                ' with one, in matching order.
                                If appliedToTxnChild.TxnID <> "" Then
                                    ' The child's own TxnID fills this column. The refund's
                                    ' cust.TxnID is not written by this insert.
                                    .Parameters.AddWithValue("@TxnID", appliedToTxnChild.TxnID)
                                    sqlSubcmd = sqlSubcmd & "TxnID"
                                    sqlcmdvalue = sqlcmdvalue & "@TxnID"
                                End If
                                If appliedToTxnChild.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", appliedToTxnChild.TxnType)
                                    sqlSubcmd = sqlSubcmd & ",TxnType"
                                    sqlcmdvalue = sqlcmdvalue & ",@TxnType"
                                End If
                                If appliedToTxnChild.TxnDate <> "" Then
                                    ' A child TxnDate is parsed with Convert.ToDateTime and the
                                    ' current culture. Text that fails to parse skips only this
                                    ' child.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(appliedToTxnChild.TxnDate))
                                    sqlSubcmd = sqlSubcmd & ",TxnDate"
                                    sqlcmdvalue = sqlcmdvalue & ",@TxnDate"
                                End If
                                If appliedToTxnChild.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", appliedToTxnChild.RefNumber)
                                    sqlSubcmd = sqlSubcmd & ",RefNumber"
                                    sqlcmdvalue = sqlcmdvalue & ",@RefNumber"
                                End If
                                If appliedToTxnChild.BalanceRemaining <> "" Then
                                    ' The remaining balances and amounts all use the
                                    ' invariant-culture decimal parse. "250.00" is bound as
                                    ' 250.00.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(appliedToTxnChild.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubcmd = sqlSubcmd & ",BalanceRemaining"
                                    sqlcmdvalue = sqlcmdvalue & ",@BalanceRemaining"
                                End If
                                If appliedToTxnChild.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(appliedToTxnChild.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubcmd = sqlSubcmd & ",CreditRemaining"
                                    sqlcmdvalue = sqlcmdvalue & ",@CreditRemaining"
                                End If
                                If appliedToTxnChild.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(appliedToTxnChild.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubcmd = sqlSubcmd & ",CreditRemainingInHomeCurrency"
                                    sqlcmdvalue = sqlcmdvalue & ",@CreditRemainingInHomeCurrency"
                                End If
                                If appliedToTxnChild.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(appliedToTxnChild.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubcmd = sqlSubcmd & ",RefundAmountInHomeCurrency"
                                    sqlcmdvalue = sqlcmdvalue & ",@RefundAmountInHomeCurrency"
                                End If
                                If appliedToTxnChild.Amount <> "" Then
                                    ' Amount follows the same rule. A blank Amount leaves the
                                    ' column to the table's default.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(appliedToTxnChild.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubcmd = sqlSubcmd & ",Amount"
                                    sqlcmdvalue = sqlcmdvalue & ",@Amount"
                                End If
                                If appliedToTxnChild.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(appliedToTxnChild.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubcmd = sqlSubcmd & ",DiscountAmount"
                                    sqlcmdvalue = sqlcmdvalue & ",@DiscountAmount"
                                End If
                                If appliedToTxnChild.DiscountAccountRef_ListID <> "" Then
                                    ' Discount account and class references are bound as text,
                                    ' each tested separately like the parent's ListID and FullName
                                    ' pairs.
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", appliedToTxnChild.DiscountAccountRef_ListID)
                                    sqlSubcmd = sqlSubcmd & ",DiscountAccountRef_ListID"
                                    sqlcmdvalue = sqlcmdvalue & ",@DiscountAccountRef_ListID"
                                End If
                                If appliedToTxnChild.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", appliedToTxnChild.DiscountAccountRef_FullName)
                                    sqlSubcmd = sqlSubcmd & ",DiscountAccountRef_FullName"
                                    sqlcmdvalue = sqlcmdvalue & ",@DiscountAccountRef_FullName"
                                End If
                                If appliedToTxnChild.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", appliedToTxnChild.DiscountClassRef_ListID)
                                    sqlSubcmd = sqlSubcmd & ",DiscountClassRef_ListID"
                                    sqlcmdvalue = sqlcmdvalue & ",@DiscountClassRef_ListID"
                                End If
                                If appliedToTxnChild.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", appliedToTxnChild.DiscountClassRef_FullName)
                                    sqlSubcmd = sqlSubcmd & ",DiscountClassRef_FullName"
                                    sqlcmdvalue = sqlcmdvalue & ",@DiscountClassRef_FullName"
                                End If

                                ' PARENT_IDKEY is written only when non-empty. Otherwise the
                                ' column takes the table's default.
                                If appliedToTxnChild.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is bound as text exactly as held on the child.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", appliedToTxnChild.PARENT_IDKEY)
                                    sqlSubcmd = sqlSubcmd & ",PARENT_IDKEY"
                                    sqlcmdvalue = sqlcmdvalue & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum goes through CStr before the empty test, so the check
                                ' works whatever type SeqNum holds. Integer.Parse then sends it as
                                ' an integer.
                                If CStr(appliedToTxnChild.SeqNum) <> "" Then
                                    ' Integer.Parse receives SeqNum after the implicit conversion
                                    ' allowed by Option Strict Off. A SeqNum of 2 is bound as 2,
                                    ' and non-numeric text throws and skips the child.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(appliedToTxnChild.SeqNum))
                                    sqlSubcmd = sqlSubcmd & ",SeqNum"
                                    sqlcmdvalue = sqlcmdvalue & ",@SeqNum"
                                End If

                                ' For example, with TxnID, Amount and SeqNum set, this gives
                                ' "INSERT INTO appliedtotxnret ( TxnID,Amount,SeqNum ) VALUES (
                                ' @TxnID,@Amount,@SeqNum )".
                                sqlcmd = sqlcmd & sqlSubcmd & " ) VALUES ( " & sqlcmdvalue & " )"

                                ' The child inserts run on the same open connection as the parent
                                ' writes.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                ' With only TxnType and Amount set, the column list starts with a
                                ' comma, because the leading-comma rule expects TxnID to come
                                ' first.
                                .CommandText = sqlcmd
                            End With

                            ' No counter moves after a child insert. gRowsAdded and gRowsUpdated
                            ' reflect parent rows only.
                            commandMySQL.ExecuteNonQuery()


                        Catch ex As Exception
                            ' Only the failing child's command is disposed here.
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' The log and the error entry carry the child's own TxnID, not the
                            ' TxnID of the refund being processed. A failed child does not stop
                            ' the remaining children of the same parent.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & appliedToTxnChild.TxnID & ". " & sqlcmd & " " & ex.Message, gMyName, False)
                            ' Child errors are filed under the table name "AppliedToTxnRet", while
                            ' parent errors use TableNameQB. The two kinds can therefore be told
                            ' apart in the error list.
                            NewError("AppliedToTxnRet", "Populating MySQL server", ex.Message, appliedToTxnChild.TxnID, Nothing)
                        End Try
                    Next

                Else
                    ' This delete runs for every parent with an empty child list, and no cancel
                    ' check comes before it. Even after cancellation is requested, parents without
                    ' children still reach this delete until a parent with children is met.
                    DeleteChildRecordFromDB("appliedtotxnret", cust.TxnID)
                End If
            End If
        Next
    End Sub

End Class
