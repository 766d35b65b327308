' Copies credit-card refund records into the arrefundcreditcard table of an OleDb database, then
' copies each refund's applied-to-transaction rows into appliedtotxnret. Every refund property
' arrives as text. A parameter is bound only for a property that is not empty, and it is turned
' into a DateTime, Integer or Decimal where the column needs one. A COUNT lookup on TxnID chooses
' between an UPDATE and an INSERT, and each statement is built up one clause at a time. The work
' shares several things with the rest of the class: the commandAccess field, the already open
' oConnAccess connection, and the global cancel flag, progress counters and row counters. Child
' rows are handled in a second pass, after every parent record has been tried.
Imports System.Data.OleDb

Partial Public Class ARRefundCreditCards

    ''' <summary>
    ''' Writes each refund in the list to arrefundcreditcard, updating rows whose TxnID already
    ''' exists and inserting the rest. When gSupportSubTablesPopulate is set, it then rewrites the
    ''' appliedtotxnret rows of every refund, only deleting them for one with none. oConnAccess must
    ''' already be open, because every command runs on it and nothing here opens it. A failure in one
    ''' record is logged, reported through NewError and skipped; only a cancel ends the method early.
    ''' </summary>
    Private Sub AccessPopulate(_aRRefundCreditCardtList As List(Of ARRefundCreditCard))
        ' Sql is declared outside the loop and the Try, so the Catch blocks can log the statement
        ' text built so far for the failing record. The same variable is reused for the lookup,
        ' the parent statements and the child inserts.
        Dim sSqlSelect As String = ""
        Dim Sql As String = ""
        Dim sSqlFields As String = ""
        Dim sSqlValues As String = ""
        ' Declared As Object because ExecuteScalar returns Object. The later "> 0" test compares
        ' the boxed count without any explicit conversion.
        Dim cntRec As Object = 0
        ' Each record has its own Try, so an error in one record only skips that record. The loop
        ' then moves on to the next refund in the list.
        For Each p As ARRefundCreditCard In _aRRefundCreditCardtList
            Try
                ' Cancel is checked once per record, before any work on that record. Records
                ' already written stay in the database. Exit Sub also skips the child-table pass
                ' completely, so no appliedtotxnret rows are touched after a cancel here.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                RaiseEvent StatusEvent("Sending to database: ARRefundCreditCard")
                ' The counter goes up before the write, so it counts records attempted, not
                ' records stored. For example, if the third of ten records fails, RecordEvent
                ' still ends at 10 against gtotalRecord, and gRowsAdded plus gRowsUpdated ends at
                ' 9.
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Or evaluates both sides. When no condition holds, no lookup runs and cntRec
                ' keeps its earlier value. If the flags stay that way for the whole call, cntRec
                ' stays 0 and every record takes the insert path.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' Only whether the count is above zero matters. A count of 2, from duplicate
                    ' TxnIDs, still takes the update path, and the UPDATE's WHERE clause then
                    ' changes every matching row.
                    sSqlSelect = "SELECT COUNT(*) FROM arrefundcreditcard WHERE TxnID = @TxnID"
                    commandAccess = New OleDbCommand(sSqlSelect, oConnAccess)
                    ' If(p.TxnID, "") binds an empty string instead of Nothing when the refund has
                    ' no TxnID. The lookup then counts rows whose TxnID is an empty string.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(p.TxnID, ""))
                    cntRec = commandAccess.ExecuteScalar()
                    ' The lookup command is disposed before commandAccess is pointed at the new
                    ' UPDATE or INSERT command, so it is not left open.
                    commandAccess.Dispose()
                End If

                ' The update path rewrites the existing row. The insert path adds a new one. Both
                ' paths list only the properties that are not empty.
                If cntRec > 0 Then
                    Sql = "UPDATE arrefundcreditcard Set "
                    ' The command is created with no connection. Connection, CommandType and
                    ' CommandText are set only after all parameters are added, just before
                    ' ExecuteNonQuery.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated is the only assignment written without a leading comma. When
                        ' it is empty, the text reads "Set ," and the Replace further down removes
                        ' that comma. Every later field adds its own comma in front.
                        If p.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text using the current culture. Text it
                            ' cannot parse throws here, so the Catch logs the record and the
                            ' record is skipped before anything is written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(p.TimeCreated))
                            Sql = Sql & "TimeCreated=@TimeCreated"
                        End If
                        ' A property that is empty is left out of SET, so that column keeps its
                        ' stored value. In VB a Nothing string compares equal to "", so properties
                        ' that are Nothing are skipped the same way. An update therefore never
                        ' blanks a column.
                        If p.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(p.TimeModified))
                            Sql = Sql & ",TimeModified=@TimeModified"
                        End If
                        If p.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", p.EditSequence)
                            Sql = Sql & ",EditSequence=@EditSequence"
                        End If
                        ' Integer.Parse throws FormatException for text that is not a number. It
                        ' throws OverflowException for values outside the Int32 range. Either way
                        ' the Catch below logs the error and the record is skipped.
                        If p.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(p.TxnNumber))
                            Sql = Sql & ",TxnNumber=@TxnNumber"
                        End If
                        If p.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", p.CustomerRef_ListID)
                            Sql = Sql & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If p.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", p.CustomerRef_FullName)
                            Sql = Sql & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If p.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", p.RefundFromAccountRef_ListID)
                            Sql = Sql & ",RefundFromAccountRef_ListID=@RefundFromAccountRef_ListID"
                        End If
                        If p.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", p.RefundFromAccountRef_FullName)
                            Sql = Sql & ",RefundFromAccountRef_FullName=@RefundFromAccountRef_FullName"
                        End If
                        If p.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", p.ARAccountRef_ListID)
                            Sql = Sql & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If
                        If p.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", p.ARAccountRef_FullName)
                            Sql = Sql & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If
                        ' TxnDate is converted the same way as TimeCreated, so it is also parsed
                        ' using the current culture.
                        If p.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(p.TxnDate))
                            Sql = Sql & ",TxnDate=@TxnDate"
                        End If
                        If p.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", p.RefNumber)
                            Sql = Sql & ",RefNumber=@RefNumber"
                        End If
                        If p.TotalAmount <> "" Then
                            ' Convert.ToDecimal reads the decimal and group separators from the
                            ' invariant culture, so QuickBooks' dot decimal reads the same on any
                            ' machine.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(p.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            Sql = Sql & ",TotalAmount=@TotalAmount"
                        End If
                        ' The five address lines, city, state, postal code, country and note are
                        ' bound as the raw strings, with no conversion. Each one follows the same
                        ' rule: update it only when it is not empty.
                        If p.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", p.Address_Addr1)
                            Sql = Sql & ",Address_Addr1=@Address_Addr1"
                        End If
                        If p.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", p.Address_Addr2)
                            Sql = Sql & ",Address_Addr2=@Address_Addr2"
                        End If
                        If p.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", p.Address_Addr3)
                            Sql = Sql & ",Address_Addr3=@Address_Addr3"
                        End If
                        If p.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", p.Address_Addr4)
                            Sql = Sql & ",Address_Addr4=@Address_Addr4"
                        End If
                        If p.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", p.Address_Addr5)
                            Sql = Sql & ",Address_Addr5=@Address_Addr5"
                        End If
                        If p.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", p.Address_City)
                            Sql = Sql & ",Address_City=@Address_City"
                        End If
                        If p.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", p.Address_State)
                            Sql = Sql & ",Address_State=@Address_State"
                        End If
                        If p.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", p.Address_PostalCode)
                            Sql = Sql & ",Address_PostalCode=@Address_PostalCode"
                        End If
                        If p.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", p.Address_Country)
                            Sql = Sql & ",Address_Country=@Address_Country"
                        End If
                        If p.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", p.Address_Note)
                            Sql = Sql & ",Address_Note=@Address_Note"
                        End If
                        If p.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", p.PaymentMethodRef_ListID)
                            Sql = Sql & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If
                        If p.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", p.PaymentMethodRef_FullName)
                            Sql = Sql & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If
                        ' The brackets let Memo be read as a column name rather than as an Access
                        ' SQL keyword. The parameter name differs from the column name. Binding is
                        ' by position, so only the order of the parameters matters.
                        If p.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", p.Memo)
                            Sql = Sql & ",[Memo]=@FooMemo"
                        End If
                        ' The card number is bound as the same text the refund object holds. No
                        ' formatting or masking is applied here.
                        If p.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", p.CCTII_CreditCardNumber)
                            Sql = Sql & ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        ' Expiration month and year are stored as integers. Text such as "07"
                        ' parses to 7. A value with letters in it throws, and the whole record is
                        ' skipped.
                        If p.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(p.CCTII_ExpirationMonth))
                            Sql = Sql & ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        If p.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(p.CCTII_ExpirationYear))
                            Sql = Sql & ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If p.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", p.CCTII_NameOnCard)
                            Sql = Sql & ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If p.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", p.CCTII_CreditCardAddress)
                            Sql = Sql & ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If p.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", p.CCTII_CreditCardPostalCode)
                            Sql = Sql & ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If p.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", p.CCTII_CommercialCardCode)
                            Sql = Sql & ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If p.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", p.CCTII_TransactionMode)
                            Sql = Sql & ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If p.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", p.CCTII_CreditCardTxnType)
                            Sql = Sql & ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        ' The result code, payment grouping code and authorization stamp are the
                        ' only transaction-result fields parsed as Integer. The other result
                        ' fields stay text.
                        If p.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(p.CCTRI_ResultCode))
                            Sql = Sql & ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If p.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", p.CCTRI_ResultMessage)
                            Sql = Sql & ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If p.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", p.CCTRI_CreditCardTransID)
                            Sql = Sql & ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If p.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", p.CCTRI_MerchantAccountNumber)
                            Sql = Sql & ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If p.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", p.CCTRI_AuthorizationCode)
                            Sql = Sql & ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If p.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", p.CCTRI_AVSStreet)
                            Sql = Sql & ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If p.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", p.CCTRI_AVSZip)
                            Sql = Sql & ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If p.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", p.CCTRI_CardSecurityCodeMatch)
                            Sql = Sql & ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If p.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", p.CCTRI_ReconBatchID)
                            Sql = Sql & ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        If p.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(p.CCTRI_PaymentGroupingCode))
                            Sql = Sql & ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If p.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", p.CCTRI_PaymentStatus)
                            Sql = Sql & ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        ' The authorization time goes through Convert.ToDateTime using the current
                        ' culture, like the other date fields.
                        If p.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(p.CCTRI_TxnAuthorizationTime))
                            Sql = Sql & ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If p.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(p.CCTRI_TxnAuthorizationStamp))
                            Sql = Sql & ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If p.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", p.CCTRI_ClientTransID)
                            Sql = Sql & ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        ' The home-currency amount and the exchange rate use the invariant
                        ' culture, the same as TotalAmount. For example, "1.25" always becomes
                        ' 1.25 whatever the machine's locale.
                        If p.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(p.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            Sql = Sql & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If p.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(p.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            Sql = Sql & ",ExchangeRate=@ExchangeRate"
                        End If
                        If p.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", p.CurrencyRef_ListID)
                            Sql = Sql & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If p.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", p.CurrencyRef_FullName)
                            Sql = Sql & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If p.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", p.ExternalGUID)
                            Sql = Sql & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is always assigned the empty string on update. This also
                        ' guarantees SET contains at least one assignment, so the statement is
                        ' valid even when every optional property is empty.
                        .Parameters.AddWithValue("@LSData", "")
                        Sql = Sql & ",LSData=@LSData"
                        If p.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", p.UserData)
                            Sql = Sql & ",UserData=@UserData"
                        End If
                        ' The OleDb provider binds parameters by position, not by name. The
                        ' parameters must therefore be added in the same order as their
                        ' placeholders appear in Sql. TxnID is added last because the WHERE clause
                        ' comes last.
                        .Parameters.AddWithValue("@TxnID", If(p.TxnID, ""))
                        Sql = Sql & " WHERE TxnID=@TxnID"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' Example: TimeCreated is empty and only EditSequence is set. The text
                        ' "UPDATE arrefundcreditcard Set
                        ' ,EditSequence=@EditSequence,LSData=@LSData WHERE TxnID=@TxnID" becomes
                        ' "... Set EditSequence=@EditSequence,...".
                        Sql = Sql.Replace("Set ,", "Set ")
                        .CommandText = Sql

                    End With
                    commandAccess.ExecuteNonQuery()
                    ' gRowsUpdated goes up only when ExecuteNonQuery returns without throwing. A
                    ' failed update leaves the counter unchanged.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    ' The field and value lists are shared across loop passes, so they must be
                    ' cleared for each record. Otherwise the previous record's columns would be
                    ' carried into this INSERT.
                    sSqlFields = ""
                    sSqlValues = ""
                    Sql = "INSERT INTO arrefundcreditcard ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID goes first and has no comma. Each field after it adds a comma in
                        ' front of its entry in both lists. This keeps the column list, the
                        ' placeholder list and the parameter order aligned one to one.
                        If p.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", p.TxnID)
                            sSqlFields = sSqlFields & "TxnID"
                            sSqlValues = sSqlValues & "@TxnID"
                        End If
                        ' The insert path uses the same skip-if-empty tests and the same
                        ' conversions as the update path. Properties left out here get whatever
                        ' the table gives a column that is not named in an INSERT.
                        If p.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(p.TimeCreated))
                            sSqlFields = sSqlFields & ",TimeCreated"
                            sSqlValues = sSqlValues & ",@TimeCreated"
                        End If
                        If p.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(p.TimeModified))
                            sSqlFields = sSqlFields & ",TimeModified"
                            sSqlValues = sSqlValues & ",@TimeModified"
                        End If
                        If p.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", p.EditSequence)
                            sSqlFields = sSqlFields & ",EditSequence"
                            sSqlValues = sSqlValues & ",@EditSequence"
                        End If
                        If p.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(p.TxnNumber))
                            sSqlFields = sSqlFields & ",TxnNumber"
                            sSqlValues = sSqlValues & ",@TxnNumber"
                        End If
                        If p.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", p.CustomerRef_ListID)
                            sSqlFields = sSqlFields & ",CustomerRef_ListID"
                            sSqlValues = sSqlValues & ",@CustomerRef_ListID"
                        End If
                        If p.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", p.CustomerRef_FullName)
                            sSqlFields = sSqlFields & ",CustomerRef_FullName"
                            sSqlValues = sSqlValues & ",@CustomerRef_FullName"
                        End If
                        If p.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", p.RefundFromAccountRef_ListID)
                            sSqlFields = sSqlFields & ",RefundFromAccountRef_ListID"
                            sSqlValues = sSqlValues & ",@RefundFromAccountRef_ListID"
                        End If
                        If p.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", p.RefundFromAccountRef_FullName)
                            sSqlFields = sSqlFields & ",RefundFromAccountRef_FullName"
                            sSqlValues = sSqlValues & ",@RefundFromAccountRef_FullName"
                        End If
                        If p.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", p.ARAccountRef_ListID)
                            sSqlFields = sSqlFields & ",ARAccountRef_ListID"
                            sSqlValues = sSqlValues & ",@ARAccountRef_ListID"
                        End If
                        If p.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", p.ARAccountRef_FullName)
                            sSqlFields = sSqlFields & ",ARAccountRef_FullName"
                            sSqlValues = sSqlValues & ",@ARAccountRef_FullName"
                        End If
                        ' TxnDate is parsed with Convert.ToDateTime using the current culture, as
                        ' it is on the update path.
                        If p.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(p.TxnDate))
                            sSqlFields = sSqlFields & ",TxnDate"
                            sSqlValues = sSqlValues & ",@TxnDate"
                        End If
                        If p.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", p.RefNumber)
                            sSqlFields = sSqlFields & ",RefNumber"
                            sSqlValues = sSqlValues & ",@RefNumber"
                        End If
                        If p.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(p.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sSqlFields = sSqlFields & ",TotalAmount"
                            sSqlValues = sSqlValues & ",@TotalAmount"
                        End If
                        If p.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", p.Address_Addr1)
                            sSqlFields = sSqlFields & ",Address_Addr1"
                            sSqlValues = sSqlValues & ",@Address_Addr1"
                        End If
                        If p.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", p.Address_Addr2)
                            sSqlFields = sSqlFields & ",Address_Addr2"
                            sSqlValues = sSqlValues & ",@Address_Addr2"
                        End If
                        If p.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", p.Address_Addr3)
                            sSqlFields = sSqlFields & ",Address_Addr3"
                            sSqlValues = sSqlValues & ",@Address_Addr3"
                        End If
                        If p.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", p.Address_Addr4)
                            sSqlFields = sSqlFields & ",Address_Addr4"
                            sSqlValues = sSqlValues & ",@Address_Addr4"
                        End If
                        If p.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", p.Address_Addr5)
                            sSqlFields = sSqlFields & ",Address_Addr5"
                            sSqlValues = sSqlValues & ",@Address_Addr5"
                        End If
                        If p.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", p.Address_City)
                            sSqlFields = sSqlFields & ",Address_City"
                            sSqlValues = sSqlValues & ",@Address_City"
                        End If
                        If p.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", p.Address_State)
                            sSqlFields = sSqlFields & ",Address_State"
                            sSqlValues = sSqlValues & ",@Address_State"
                        End If
                        If p.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", p.Address_PostalCode)
                            sSqlFields = sSqlFields & ",Address_PostalCode"
                            sSqlValues = sSqlValues & ",@Address_PostalCode"
                        End If
                        If p.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", p.Address_Country)
                            sSqlFields = sSqlFields & ",Address_Country"
                            sSqlValues = sSqlValues & ",@Address_Country"
                        End If
                        If p.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", p.Address_Note)
                            sSqlFields = sSqlFields & ",Address_Note"
                            sSqlValues = sSqlValues & ",@Address_Note"
                        End If
                        If p.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", p.PaymentMethodRef_ListID)
                            sSqlFields = sSqlFields & ",PaymentMethodRef_ListID"
                            sSqlValues = sSqlValues & ",@PaymentMethodRef_ListID"
                        End If
                        If p.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", p.PaymentMethodRef_FullName)
                            sSqlFields = sSqlFields & ",PaymentMethodRef_FullName"
                            sSqlValues = sSqlValues & ",@PaymentMethodRef_FullName"
                        End If
                        ' [Memo] is bracketed in the column list for the same reason as in the
                        ' UPDATE. Its parameter is still placed by position, between
                        ' PaymentMethodRef_FullName and the card fields.
                        If p.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", p.Memo)
                            sSqlFields = sSqlFields & ",[Memo]"
                            sSqlValues = sSqlValues & ",@FooMemo"
                        End If
                        If p.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", p.CCTII_CreditCardNumber)
                            sSqlFields = sSqlFields & ",CCTII_CreditCardNumber"
                            sSqlValues = sSqlValues & ",@CCTII_CreditCardNumber"
                        End If
                        ' Month, year and the other Integer.Parse fields throw on text that is not
                        ' numeric or is out of range. The throw aborts this record's insert before
                        ' ExecuteNonQuery runs, so no partial row is written.
                        If p.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(p.CCTII_ExpirationMonth))
                            sSqlFields = sSqlFields & ",CCTII_ExpirationMonth"
                            sSqlValues = sSqlValues & ",@CCTII_ExpirationMonth"
                        End If
                        If p.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(p.CCTII_ExpirationYear))
                            sSqlFields = sSqlFields & ",CCTII_ExpirationYear"
                            sSqlValues = sSqlValues & ",@CCTII_ExpirationYear"
                        End If
                        If p.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", p.CCTII_NameOnCard)
                            sSqlFields = sSqlFields & ",CCTII_NameOnCard"
                            sSqlValues = sSqlValues & ",@CCTII_NameOnCard"
                        End If
                        If p.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", p.CCTII_CreditCardAddress)
                            sSqlFields = sSqlFields & ",CCTII_CreditCardAddress"
                            sSqlValues = sSqlValues & ",@CCTII_CreditCardAddress"
                        End If
                        If p.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", p.CCTII_CreditCardPostalCode)
                            sSqlFields = sSqlFields & ",CCTII_CreditCardPostalCode"
                            sSqlValues = sSqlValues & ",@CCTII_CreditCardPostalCode"
                        End If
                        If p.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", p.CCTII_CommercialCardCode)
                            sSqlFields = sSqlFields & ",CCTII_CommercialCardCode"
                            sSqlValues = sSqlValues & ",@CCTII_CommercialCardCode"
                        End If
                        If p.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", p.CCTII_TransactionMode)
                            sSqlFields = sSqlFields & ",CCTII_TransactionMode"
                            sSqlValues = sSqlValues & ",@CCTII_TransactionMode"
                        End If
                        If p.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", p.CCTII_CreditCardTxnType)
                            sSqlFields = sSqlFields & ",CCTII_CreditCardTxnType"
                            sSqlValues = sSqlValues & ",@CCTII_CreditCardTxnType"
                        End If
                        If p.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(p.CCTRI_ResultCode))
                            sSqlFields = sSqlFields & ",CCTRI_ResultCode"
                            sSqlValues = sSqlValues & ",@CCTRI_ResultCode"
                        End If
                        If p.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", p.CCTRI_ResultMessage)
                            sSqlFields = sSqlFields & ",CCTRI_ResultMessage"
                            sSqlValues = sSqlValues & ",@CCTRI_ResultMessage"
                        End If
                        If p.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", p.CCTRI_CreditCardTransID)
                            sSqlFields = sSqlFields & ",CCTRI_CreditCardTransID"
                            sSqlValues = sSqlValues & ",@CCTRI_CreditCardTransID"
                        End If
                        If p.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", p.CCTRI_MerchantAccountNumber)
                            sSqlFields = sSqlFields & ",CCTRI_MerchantAccountNumber"
                            sSqlValues = sSqlValues & ",@CCTRI_MerchantAccountNumber"
                        End If
                        If p.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", p.CCTRI_AuthorizationCode)
                            sSqlFields = sSqlFields & ",CCTRI_AuthorizationCode"
                            sSqlValues = sSqlValues & ",@CCTRI_AuthorizationCode"
                        End If
                        If p.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", p.CCTRI_AVSStreet)
                            sSqlFields = sSqlFields & ",CCTRI_AVSStreet"
                            sSqlValues = sSqlValues & ",@CCTRI_AVSStreet"
                        End If
                        If p.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", p.CCTRI_AVSZip)
                            sSqlFields = sSqlFields & ",CCTRI_AVSZip"
                            sSqlValues = sSqlValues & ",@CCTRI_AVSZip"
                        End If
                        If p.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", p.CCTRI_CardSecurityCodeMatch)
                            sSqlFields = sSqlFields & ",CCTRI_CardSecurityCodeMatch"
                            sSqlValues = sSqlValues & ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If p.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", p.CCTRI_ReconBatchID)
                            sSqlFields = sSqlFields & ",CCTRI_ReconBatchID"
                            sSqlValues = sSqlValues & ",@CCTRI_ReconBatchID"
                        End If
                        If p.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(p.CCTRI_PaymentGroupingCode))
                            sSqlFields = sSqlFields & ",CCTRI_PaymentGroupingCode"
                            sSqlValues = sSqlValues & ",@CCTRI_PaymentGroupingCode"
                        End If
                        If p.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", p.CCTRI_PaymentStatus)
                            sSqlFields = sSqlFields & ",CCTRI_PaymentStatus"
                            sSqlValues = sSqlValues & ",@CCTRI_PaymentStatus"
                        End If
                        If p.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(p.CCTRI_TxnAuthorizationTime))
                            sSqlFields = sSqlFields & ",CCTRI_TxnAuthorizationTime"
                            sSqlValues = sSqlValues & ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If p.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(p.CCTRI_TxnAuthorizationStamp))
                            sSqlFields = sSqlFields & ",CCTRI_TxnAuthorizationStamp"
                            sSqlValues = sSqlValues & ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If p.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", p.CCTRI_ClientTransID)
                            sSqlFields = sSqlFields & ",CCTRI_ClientTransID"
                            sSqlValues = sSqlValues & ",@CCTRI_ClientTransID"
                        End If
                        ' The home-currency amount and the exchange rate are converted with the
                        ' invariant culture, matching the update path.
                        If p.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(p.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sSqlFields = sSqlFields & ",TotalAmountInHomeCurrency"
                            sSqlValues = sSqlValues & ",@TotalAmountInHomeCurrency"
                        End If
                        If p.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(p.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sSqlFields = sSqlFields & ",ExchangeRate"
                            sSqlValues = sSqlValues & ",@ExchangeRate"
                        End If
                        If p.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", p.CurrencyRef_ListID)
                            sSqlFields = sSqlFields & ",CurrencyRef_ListID"
                            sSqlValues = sSqlValues & ",@CurrencyRef_ListID"
                        End If
                        If p.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", p.CurrencyRef_FullName)
                            sSqlFields = sSqlFields & ",CurrencyRef_FullName"
                            sSqlValues = sSqlValues & ",@CurrencyRef_FullName"
                        End If
                        If p.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", p.ExternalGUID)
                            sSqlFields = sSqlFields & ",ExternalGUID"
                            sSqlValues = sSqlValues & ",@ExternalGUID"
                        End If
                        ' UserData is the last optional column. Unlike the UPDATE, the INSERT
                        ' never names LSData, so new rows get no LSData value from this method.
                        If p.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", p.UserData)
                            sSqlFields = sSqlFields & ",UserData"
                            sSqlValues = sSqlValues & ",@UserData"
                        End If
                        ' Example: only TxnID "T1" and TotalAmount "12.50" are set. Sql becomes
                        ' "INSERT INTO arrefundcreditcard ( TxnID,TotalAmount ) VALUES (
                        ' @TxnID,@TotalAmount )", and the two parameters are bound in that order.
                        Sql = Sql & sSqlFields & " ) VALUES ( " & sSqlValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    commandAccess.ExecuteNonQuery()
                    ' gRowsAdded counts only inserts that executed without an exception. Together
                    ' with gRowsUpdated it gives the number of parent records actually written.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                ' commandAccess holds whichever command was current when the error occurred. That
                ' may be the lookup command if ExecuteScalar threw, or the partly built UPDATE or
                ' INSERT command.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log line carries the TxnID, the statement text built so far and the
                ' exception message. p.TxnID being Nothing just concatenates as an empty string.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & p.TxnID & ". " & Sql & " " & ex.Message, gMyName, False)
                ' The error is recorded under TableNameQB with the parent TxnID. The loop then
                ' continues with the next refund.
                NewError(TableNameQB, "Populating Access", ex.Message, p.TxnID, Nothing)
            End Try
        Next

        ' Children are written only after every parent record has been attempted. A child pass
        ' still runs for a refund whose parent write failed in the first loop.
        If gSupportSubTablesPopulate Then
            ' The same list is walked a second time, in the same order as the first pass.
            For Each p As ARRefundCreditCard In _aRRefundCreditCardtList
                ' For refunds with an empty child list only the delete runs, so their existing
                ' appliedtotxnret rows are removed and nothing is inserted.
                If p.appliedToTxnRetList.Count > 0 Then
                    ' In this pass, cancel is checked only for refunds that have child rows. It is
                    ' not checked between the individual child inserts of one refund.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' The existing child rows for this TxnID are removed before the new ones are
                    ' inserted. Running the populate again for the same refund therefore replaces
                    ' its children instead of adding copies.
                    DeleteChildRecordFromDB("appliedtotxnret", p.TxnID)
                    RaiseEvent StatusEvent("Sending to database: " & "AppliedToTxnRet")
                    ' Progress restarts for each refund. With three children, RecordEvent reports
                    ' (1,3), (2,3) and (3,3), and the next refund starts again at 1.
                    Dim i As Long = 0
                    Dim Len As Long = p.appliedToTxnRetList.Count
                    For Each subp As AppliedToTxnRet In p.appliedToTxnRetList
                        Try
                            i = i + 1
                            RaiseEvent RecordEvent(i, Len)
                            ' The lists are cleared for each child, because they still hold the
                            ' previous child's or parent's columns.
                            sSqlFields = ""
                            sSqlValues = ""
                            Sql = "INSERT INTO appliedtotxnret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' This is the child's own TxnID property, not the parent's. The
                                ' link to the parent comes only from whatever PARENT_IDKEY the
                                ' child object carries.
                                If subp.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", subp.TxnID)
                                    sSqlFields = sSqlFields & "TxnID"
                                    sSqlValues = sSqlValues & "@TxnID"
                                End If
                                If subp.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", subp.TxnType)
                                    sSqlFields = sSqlFields & ",TxnType"
                                    sSqlValues = sSqlValues & ",@TxnType"
                                End If
                                If subp.TxnDate <> "" Then
                                    ' The child's TxnDate is parsed using the current culture,
                                    ' like the parent's dates.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(subp.TxnDate))
                                    sSqlFields = sSqlFields & ",TxnDate"
                                    sSqlValues = sSqlValues & ",@TxnDate"
                                End If
                                If subp.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", subp.RefNumber)
                                    sSqlFields = sSqlFields & ",RefNumber"
                                    sSqlValues = sSqlValues & ",@RefNumber"
                                End If
                                If subp.BalanceRemaining <> "" Then
                                    ' All five amount fields of the child go through
                                    ' Convert.ToDecimal with the invariant culture, the same as
                                    ' the parent's currency values.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(subp.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    sSqlFields = sSqlFields & ",BalanceRemaining"
                                    sSqlValues = sSqlValues & ",@BalanceRemaining"
                                End If
                                If subp.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(subp.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    sSqlFields = sSqlFields & ",CreditRemaining"
                                    sSqlValues = sSqlValues & ",@CreditRemaining"
                                End If
                                If subp.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(subp.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    sSqlFields = sSqlFields & ",CreditRemainingInHomeCurrency"
                                    sSqlValues = sSqlValues & ",@CreditRemainingInHomeCurrency"
                                End If
                                If subp.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(subp.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    sSqlFields = sSqlFields & ",RefundAmountInHomeCurrency"
                                    sSqlValues = sSqlValues & ",@RefundAmountInHomeCurrency"
                                End If
                                If subp.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(subp.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sSqlFields = sSqlFields & ",Amount"
                                    sSqlValues = sSqlValues & ",@Amount"
                                End If
                                If subp.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(subp.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    sSqlFields = sSqlFields & ",DiscountAmount"
                                    sSqlValues = sSqlValues & ",@DiscountAmount"
                                End If
                                If subp.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", subp.DiscountAccountRef_ListID)
                                    sSqlFields = sSqlFields & ",DiscountAccountRef_ListID"
                                    sSqlValues = sSqlValues & ",@DiscountAccountRef_ListID"
                                End If
                                If subp.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", subp.DiscountAccountRef_FullName)
                                    sSqlFields = sSqlFields & ",DiscountAccountRef_FullName"
                                    sSqlValues = sSqlValues & ",@DiscountAccountRef_FullName"
                                End If
                                If subp.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", subp.DiscountClassRef_ListID)
                                    sSqlFields = sSqlFields & ",DiscountClassRef_ListID"
                                    sSqlValues = sSqlValues & ",@DiscountClassRef_ListID"
                                End If
                                If subp.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", subp.DiscountClassRef_FullName)
                                    sSqlFields = sSqlFields & ",DiscountClassRef_FullName"
                                    sSqlValues = sSqlValues & ",@DiscountClassRef_FullName"
                                End If
                                ' PARENT_IDKEY is taken from the child object as given. This
                                ' method never fills it in from p.TxnID.
                                If subp.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", subp.PARENT_IDKEY)
                                    sSqlFields = sSqlFields & ",PARENT_IDKEY"
                                    sSqlValues = sSqlValues & ",@PARENT_IDKEY"
                                End If
                                ' The test uses Nothing instead of "". For a String value, VB
                                ' treats Nothing and "" as equal, so a missing SeqNum and an empty
                                ' one are both skipped. A non-numeric value makes Integer.Parse
                                ' throw.
                                If subp.SeqNum <> Nothing Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(subp.SeqNum))
                                    sSqlFields = sSqlFields & ",SeqNum"
                                    sSqlValues = sSqlValues & ",@SeqNum"
                                End If
                                ' Example: a child with TxnID "A", Amount "5" and SeqNum "0"
                                ' builds "INSERT INTO appliedtotxnret ( TxnID,Amount,SeqNum )
                                ' VALUES ( @TxnID,@Amount,@SeqNum )".
                                Sql = Sql & sSqlFields & " ) VALUES ( " & sSqlValues & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = Sql
                            End With
                            ' Child inserts update no row counter. Only the per-refund RecordEvent
                            ' reflects them.
                            commandAccess.ExecuteNonQuery()
                        Catch ex As Exception
                            ' A failure skips only this child. The remaining children of the same
                            ' refund are still inserted, after the delete has already run.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & subp.TxnID & ". " & Sql & " " & ex.Message, gMyName, False)
                            ' The error is recorded under the fixed name "AppliedToTxnRet" with
                            ' the child's TxnID, not the parent's, so it can be traced to the
                            ' child row that failed.
                            NewError("AppliedToTxnRet", "Populating Access", ex.Message, subp.TxnID, Nothing)
                        End Try
                    Next
                Else
                    ' A refund with no children still gets the delete. Stored children for it are
                    ' cleared, so the table matches the empty list.
                    DeleteChildRecordFromDB("appliedtotxnret", p.TxnID)
                End If
            Next
        End If

    End Sub

End Class
