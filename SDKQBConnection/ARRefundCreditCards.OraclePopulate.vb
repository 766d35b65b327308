Imports OracleClient = Oracle.ManagedDataAccess.Client

Partial Public Class ARRefundCreditCards

#Region "Populate Data into Oracle Tables"

    ''' <summary>
    ''' Populate data to Oracle  database tables for current version
    ''' </summary>
    ''' <param name="_aRRefundCreditCardtList"></param>
    ''' <remarks></remarks>
    Private Sub OraclePopulate(ByVal _aRRefundCreditCardtList As List(Of ARRefundCreditCard))
        'Build the SQL String
        Dim cntRecord As String = ""
        ' Shared by every record and by both passes below. The Catch handlers log whatever text it
        ' holds when a failure occurs.
        Dim strSQLInsert As String = ""
        ' Holds the column list of the INSERT being built. It is cleared at the start of every
        ' insert, parent or child, so it never carries names from an earlier statement. The UPDATE
        ' branch never touches it, so after an update it still holds whatever the last insert left
        ' in it.
        Dim strSQLInsertCol As String = ""
        ' Holds the placeholder list that pairs with strSQLInsertCol. Each field appends to both
        ' in the same step, so the two lists always have the same number of entries, for example
        ' "TxnID,Memo" against ":TxnID,:Memo". Keep that pairing when adding a field, or the
        ' VALUES list will no longer line up with the column list.
        Dim strSQLInsertVal As String = ""
        ' Declared outside the loop, so its value carries from one record to the next. It is only
        ' reassigned when the existence check below runs. On a record that skips the check, the
        ' update/insert choice reuses the count from the last record that ran it, or 0 (insert) if
        ' none has.
        Dim lRowAdded As Object = 0

        ' Each record is written inside its own Try, so one failing record does not stop the rest
        ' of the list.
        For Each aRRefundCreditCard As ARRefundCreditCard In _aRRefundCreditCardtList
            ' Everything for one parent record sits inside this Try: the cancel check, the
            ' existence check, the building of the statement and its execution. Any exception from
            ' a parse, from the count query or from the write sends control to the Catch for this
            ' record only. The Finally then disposes whichever command was assigned last.
            Try
                'Before we do the logic check if the user cancelled the sync
                If gCancel Then
                    ' The cancel flag is read before the progress counters move. A record that
                    ' meets the cancel is therefore neither counted in gRecordSent nor written.
                    RaiseEvent CancelEvent()
                    ' Return leaves the whole method, not just this loop. The remaining parent
                    ' records are skipped, and the child-table pass below never runs, so no
                    ' applied-to lines are written for any record, including those already saved
                    ' in this pass. The Finally of this Try still runs on the way out.
                    Return
                End If

                ' The same status text is raised for every parent record. Only the RecordEvent
                ' below tells listeners how far the loop has got.
                RaiseEvent StatusEvent("Sending to database: ARRefundCreditCard")
                ' Counted before the write, so progress includes records whose write later fails.
                gRecordSent += 1
                ' Neither gRecordSent nor gtotalRecord is reset in this method. The counter keeps
                ' climbing from whatever value it held when the method was entered, and the total
                ' is whatever was last assigned to it outside this loop.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when gSupportUserDataField is set, gAppendData
                ' is empty or a refresh is writing. VB's Or evaluates both operands.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'First find out if the record exit before we create new one
                    cntRecord = "SELECT COUNT(*) FROM arrefundcreditcard WHERE TxnID = :TxnID"
                    ' oConnOracle must already be open. None of the commands in this method open
                    ' or close it.
                    commandOracle = New OracleClient.OracleCommand(cntRecord, oConnOracle)
                    ' The count query binds a single parameter, so its name and position agree
                    ' however binding is done. An empty TxnID reaches Oracle as NULL, and TxnID =
                    ' NULL matches no row. The count is then 0 and the record goes to the INSERT
                    ' branch.
                    commandOracle.Parameters.Add(New OracleClient.OracleParameter("TxnID", aRRefundCreditCard.TxnID))
                    ' COUNT(*) always returns a number, 0 when no row matches, so the result is
                    ' never Nothing.
                    lRowAdded = commandOracle.ExecuteScalar()
                    ' The count command is disposed as soon as its scalar is read, and both
                    ' branches below assign a new command before using one. When ExecuteScalar
                    ' itself throws, this line is never reached, and the Finally is what disposes
                    ' the count command.
                    commandOracle.Dispose()
                End If

                ' lRowAdded is an Object, so this comparison is late-bound on the boxed count and
                ' compiles only with Option Strict Off.
                If lRowAdded > 0 Then
                    'Update
                    strSQLInsert = "UPDATE arrefundcreditcard Set "
                    ' A count above 1 also lands in this branch. With two rows sharing one TxnID,
                    ' the single UPDATE rewrites both rows, and gRowsUpdated still grows by only
                    ' one. The command starts empty; its text is attached only after every
                    ' fragment has been appended.
                    commandOracle = New OracleClient.OracleCommand
                    With commandOracle
                        ' ODP.NET binds parameters by position unless BindByName is set, so each
                        ' parameter must be added in the same order its placeholder is appended to
                        ' the SQL text. When adding, removing or reordering a field, keep its
                        ' Parameters.Add and its string append together.
                        .Parameters.Clear()

                        ' Only this first SET fragment has no leading comma; every later fragment
                        ' brings its own. Fields that are empty are left out, so the UPDATE keeps
                        ' whatever the column already holds rather than clearing it. In VB a
                        ' Nothing string compares equal to "", so missing values are skipped the
                        ' same way.
                        If aRRefundCreditCard.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws, and the Catch below logs the error, drops this record
                            ' and continues with the next one.
                            .Parameters.Add(New OracleClient.OracleParameter("TimeCreated", Convert.ToDateTime(aRRefundCreditCard.TimeCreated)))
                            ' This fragment has no comma, so a record without TimeCreated starts
                            ' the list with a comma. For example, "Set
                            ' ,TimeModified=:TimeModified" is turned into "Set
                            ' TimeModified=:TimeModified" by the Replace just before the text is
                            ' assigned. The same repair applies whichever field happens to come
                            ' first.
                            strSQLInsert = strSQLInsert + "TimeCreated =:TimeCreated"
                        End If

                        If aRRefundCreditCard.TimeModified <> "" Then
                            ' TimeModified is parsed with the current culture, the same way as
                            ' TimeCreated. If the parse fails, the parameters and fragments
                            ' already added for this record are dropped along with the command,
                            ' and no column of the row is changed.
                            .Parameters.Add(New OracleClient.OracleParameter("TimeModified", Convert.ToDateTime(aRRefundCreditCard.TimeModified)))
                            strSQLInsert = strSQLInsert + ",TimeModified=:TimeModified"
                        End If

                        If aRRefundCreditCard.EditSequence <> "" Then
                            ' EditSequence is bound as the string it arrives as, with no
                            ' conversion in this code. Any conversion to the column's type is left
                            ' to Oracle at execution.
                            .Parameters.Add(New OracleClient.OracleParameter("EditSequence", aRRefundCreditCard.EditSequence))
                            strSQLInsert = strSQLInsert + ",EditSequence=:EditSequence"
                        End If

                        If aRRefundCreditCard.TxnNumber <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("TxnNumber", aRRefundCreditCard.TxnNumber))
                            strSQLInsert = strSQLInsert + ",TxnNumber=:TxnNumber"
                        End If

                        If aRRefundCreditCard.CustomerRef_ListID <> "" Then
                            ' Each reference's ListID and FullName are tested separately. An
                            ' update that carries only one of the pair changes that column and
                            ' leaves its partner holding its earlier value. This holds for the
                            ' customer, account, payment method and currency references alike.
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerRef_ListID", aRRefundCreditCard.CustomerRef_ListID))
                            strSQLInsert = strSQLInsert + ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If

                        If aRRefundCreditCard.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerRef_FullName", aRRefundCreditCard.CustomerRef_FullName))
                            strSQLInsert = strSQLInsert + ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If

                        If aRRefundCreditCard.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("RefundFromAccountRef_ListID", aRRefundCreditCard.RefundFromAccountRef_ListID))
                            strSQLInsert = strSQLInsert + ",RefundFromAccountRef_ListID=:RefundFromAccountRef_ListID"
                        End If

                        If aRRefundCreditCard.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("RefundFromAccountRef_FullName", aRRefundCreditCard.RefundFromAccountRef_FullName))
                            strSQLInsert = strSQLInsert + ",RefundFromAccountRef_FullName=:RefundFromAccountRef_FullName"
                        End If

                        If aRRefundCreditCard.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("ARAccountRef_ListID", aRRefundCreditCard.ARAccountRef_ListID))
                            strSQLInsert = strSQLInsert + ",ARAccountRef_ListID=:ARAccountRef_ListID"
                        End If

                        If aRRefundCreditCard.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("ARAccountRef_FullName", aRRefundCreditCard.ARAccountRef_FullName))
                            strSQLInsert = strSQLInsert + ",ARAccountRef_FullName=:ARAccountRef_FullName"
                        End If

                        If aRRefundCreditCard.TxnDate <> "" Then
                            ' TxnDate gets the same current-culture parse as the timestamps. The
                            ' same text can therefore give different days on machines whose
                            ' cultures order day and month differently, while the decimal fields
                            ' below parse identically everywhere.
                            .Parameters.Add(New OracleClient.OracleParameter("TxnDate", Convert.ToDateTime(aRRefundCreditCard.TxnDate)))
                            strSQLInsert = strSQLInsert + ",TxnDate=:TxnDate"
                        End If

                        If aRRefundCreditCard.RefNumber <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("RefNumber", aRRefundCreditCard.RefNumber))
                            strSQLInsert = strSQLInsert + ",RefNumber=:RefNumber"
                        End If

                        If aRRefundCreditCard.TotalAmount <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so "12.50" parses
                            ' the same whatever the machine's decimal separator.
                            .Parameters.Add(New OracleClient.OracleParameter("TotalAmount", Convert.ToDecimal(aRRefundCreditCard.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                            ' Convert.ToDecimal's default number style also accepts a group
                            ' separator, so "1,234.50" becomes 1234.50 and "12,50" becomes 1250
                            ' rather than 12.5. A leading minus is kept, so "-12.50" binds as
                            ' -12.50.
                            strSQLInsert = strSQLInsert + ",TotalAmount=:TotalAmount"
                        End If

                        ' The five address lines, city, state, postal code, country and note are
                        ' each written only when non-empty. On update, an incoming address with
                        ' fewer lines than the stored one leaves the higher-numbered lines holding
                        ' their earlier text.
                        If aRRefundCreditCard.Address_Addr1 <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Addr1", aRRefundCreditCard.Address_Addr1))
                            strSQLInsert = strSQLInsert + ",Address_Addr1=:Address_Addr1"
                        End If

                        If aRRefundCreditCard.Address_Addr2 <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Addr2", aRRefundCreditCard.Address_Addr2))
                            strSQLInsert = strSQLInsert + ",Address_Addr2=:Address_Addr2"
                        End If

                        If aRRefundCreditCard.Address_Addr3 <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Addr3", aRRefundCreditCard.Address_Addr3))
                            strSQLInsert = strSQLInsert + ",Address_Addr3=:Address_Addr3"
                        End If

                        If aRRefundCreditCard.Address_Addr4 <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Addr4", aRRefundCreditCard.Address_Addr4))
                            strSQLInsert = strSQLInsert + ",Address_Addr4=:Address_Addr4"
                        End If

                        If aRRefundCreditCard.Address_Addr5 <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Addr5", aRRefundCreditCard.Address_Addr5))
                            strSQLInsert = strSQLInsert + ",Address_Addr5=:Address_Addr5"
                        End If

                        If aRRefundCreditCard.Address_City <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_City", aRRefundCreditCard.Address_City))
                            strSQLInsert = strSQLInsert + ",Address_City=:Address_City"
                        End If

                        If aRRefundCreditCard.Address_State <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_State", aRRefundCreditCard.Address_State))
                            strSQLInsert = strSQLInsert + ",Address_State=:Address_State"
                        End If

                        If aRRefundCreditCard.Address_PostalCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_PostalCode", aRRefundCreditCard.Address_PostalCode))
                            strSQLInsert = strSQLInsert + ",Address_PostalCode=:Address_PostalCode"
                        End If

                        If aRRefundCreditCard.Address_Country <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Country", aRRefundCreditCard.Address_Country))
                            strSQLInsert = strSQLInsert + ",Address_Country=:Address_Country"
                        End If

                        If aRRefundCreditCard.Address_Note <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Note", aRRefundCreditCard.Address_Note))
                            strSQLInsert = strSQLInsert + ",Address_Note=:Address_Note"
                        End If

                        If aRRefundCreditCard.PaymentMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("PaymentMethodRef_ListID", aRRefundCreditCard.PaymentMethodRef_ListID))
                            strSQLInsert = strSQLInsert + ",PaymentMethodRef_ListID=:PaymentMethodRef_ListID"
                        End If

                        If aRRefundCreditCard.PaymentMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("PaymentMethodRef_FullName", aRRefundCreditCard.PaymentMethodRef_FullName))
                            strSQLInsert = strSQLInsert + ",PaymentMethodRef_FullName=:PaymentMethodRef_FullName"
                        End If

                        ' A Memo made only of spaces is not equal to "", so it passes this test
                        ' and overwrites the stored memo. Only a truly empty or missing memo is
                        ' skipped.
                        If aRRefundCreditCard.Memo <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Memo", aRRefundCreditCard.Memo))
                            strSQLInsert = strSQLInsert + ",Memo=:Memo"
                        End If

                        ' The card fields from here down to CCTII_CreditCardTxnType are bound as
                        ' strings with no parsing. None of them can throw while the statement is
                        ' built; only the date and decimal fields can abandon a record at this
                        ' stage.
                        If aRRefundCreditCard.CCTII_CreditCardNumber <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_CreditCardNumber", aRRefundCreditCard.CCTII_CreditCardNumber))
                            strSQLInsert = strSQLInsert + ",CCTII_CreditCardNumber=:CCTII_CreditCardNumber"
                        End If

                        ' Expiration month and year go in as the text received. A value such as
                        ' "07" is passed unchanged, and any numeric conversion is left to Oracle.
                        If aRRefundCreditCard.CCTII_ExpirationMonth <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_ExpirationMonth", aRRefundCreditCard.CCTII_ExpirationMonth))
                            strSQLInsert = strSQLInsert + ",CCTII_ExpirationMonth=:CCTII_ExpirationMonth"
                        End If

                        If aRRefundCreditCard.CCTII_ExpirationYear <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_ExpirationYear", aRRefundCreditCard.CCTII_ExpirationYear))
                            strSQLInsert = strSQLInsert + ",CCTII_ExpirationYear=:CCTII_ExpirationYear"
                        End If

                        If aRRefundCreditCard.CCTII_NameOnCard <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_NameOnCard", aRRefundCreditCard.CCTII_NameOnCard))
                            strSQLInsert = strSQLInsert + ",CCTII_NameOnCard=:CCTII_NameOnCard"
                        End If

                        If aRRefundCreditCard.CCTII_CreditCardAddress <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_CreditCardAddress", aRRefundCreditCard.CCTII_CreditCardAddress))
                            strSQLInsert = strSQLInsert + ",CCTII_CreditCardAddress=:CCTII_CreditCardAddress"
                        End If

                        If aRRefundCreditCard.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_CreditCardPostalCode", aRRefundCreditCard.CCTII_CreditCardPostalCode))
                            strSQLInsert = strSQLInsert + ",CCTII_CreditCardPostalCode=:CCTII_CreditCardPostalCode"
                        End If

                        If aRRefundCreditCard.CCTII_CommercialCardCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_CommercialCardCode", aRRefundCreditCard.CCTII_CommercialCardCode))
                            strSQLInsert = strSQLInsert + ",CCTII_CommercialCardCode=:CCTII_CommercialCardCode"
                        End If

                        If aRRefundCreditCard.CCTII_TransactionMode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_TransactionMode", aRRefundCreditCard.CCTII_TransactionMode))
                            strSQLInsert = strSQLInsert + ",CCTII_TransactionMode=:CCTII_TransactionMode"
                        End If

                        If aRRefundCreditCard.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_CreditCardTxnType", aRRefundCreditCard.CCTII_CreditCardTxnType))
                            strSQLInsert = strSQLInsert + ",CCTII_CreditCardTxnType=:CCTII_CreditCardTxnType"
                        End If

                        ' The CCTRI result fields follow the same skip-if-empty rule. A result
                        ' message stored earlier that is missing from the new record stays in the
                        ' row after the update.
                        If aRRefundCreditCard.CCTRI_ResultCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_ResultCode", aRRefundCreditCard.CCTRI_ResultCode))
                            strSQLInsert = strSQLInsert + ",CCTRI_ResultCode=:CCTRI_ResultCode"
                        End If

                        If aRRefundCreditCard.CCTRI_ResultMessage <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_ResultMessage", aRRefundCreditCard.CCTRI_ResultMessage))
                            strSQLInsert = strSQLInsert + ",CCTRI_ResultMessage=:CCTRI_ResultMessage"
                        End If

                        If aRRefundCreditCard.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_CreditCardTransID", aRRefundCreditCard.CCTRI_CreditCardTransID))
                            strSQLInsert = strSQLInsert + ",CCTRI_CreditCardTransID=:CCTRI_CreditCardTransID"
                        End If

                        If aRRefundCreditCard.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_MerchantAccountNumber", aRRefundCreditCard.CCTRI_MerchantAccountNumber))
                            strSQLInsert = strSQLInsert + ",CCTRI_MerchantAccountNumber=:CCTRI_MerchantAccountNumber"
                        End If

                        If aRRefundCreditCard.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_AuthorizationCode", aRRefundCreditCard.CCTRI_AuthorizationCode))
                            strSQLInsert = strSQLInsert + ",CCTRI_AuthorizationCode=:CCTRI_AuthorizationCode"
                        End If

                        If aRRefundCreditCard.CCTRI_AVSStreet <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_AVSStreet", aRRefundCreditCard.CCTRI_AVSStreet))
                            strSQLInsert = strSQLInsert + ",CCTRI_AVSStreet=:CCTRI_AVSStreet"
                        End If

                        If aRRefundCreditCard.CCTRI_AVSZip <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_AVSZip", aRRefundCreditCard.CCTRI_AVSZip))
                            strSQLInsert = strSQLInsert + ",CCTRI_AVSZip=:CCTRI_AVSZip"
                        End If

                        If aRRefundCreditCard.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_CardSecurityCodeMatch", aRRefundCreditCard.CCTRI_CardSecurityCodeMatch))
                            strSQLInsert = strSQLInsert + ",CCTRI_CardSecurityCodeMatch=:CCTRI_CardSecurityCodeMatch"
                        End If

                        If aRRefundCreditCard.CCTRI_ReconBatchID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_ReconBatchID", aRRefundCreditCard.CCTRI_ReconBatchID))
                            strSQLInsert = strSQLInsert + ",CCTRI_ReconBatchID=:CCTRI_ReconBatchID"
                        End If

                        If aRRefundCreditCard.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_PaymentGroupingCode", aRRefundCreditCard.CCTRI_PaymentGroupingCode))
                            strSQLInsert = strSQLInsert + ",CCTRI_PaymentGroupingCode=:CCTRI_PaymentGroupingCode"
                        End If

                        If aRRefundCreditCard.CCTRI_PaymentStatus <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_PaymentStatus", aRRefundCreditCard.CCTRI_PaymentStatus))
                            strSQLInsert = strSQLInsert + ",CCTRI_PaymentStatus=:CCTRI_PaymentStatus"
                        End If

                        If aRRefundCreditCard.CCTRI_TxnAuthorizationTime <> "" Then
                            ' The authorization time is the only field in the result group that is
                            ' parsed, with the same current-culture rule as the other dates. The
                            ' stamp that follows is bound as plain text.
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(aRRefundCreditCard.CCTRI_TxnAuthorizationTime)))
                            strSQLInsert = strSQLInsert + ",CCTRI_TxnAuthorizationTime=:CCTRI_TxnAuthorizationTime"
                        End If

                        If aRRefundCreditCard.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_TxnAuthorizationStamp", aRRefundCreditCard.CCTRI_TxnAuthorizationStamp))
                            strSQLInsert = strSQLInsert + ",CCTRI_TxnAuthorizationStamp=:CCTRI_TxnAuthorizationStamp"
                        End If

                        If aRRefundCreditCard.CCTRI_ClientTransID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_ClientTransID", aRRefundCreditCard.CCTRI_ClientTransID))
                            strSQLInsert = strSQLInsert + ",CCTRI_ClientTransID=:CCTRI_ClientTransID"
                        End If

                        If aRRefundCreditCard.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency total uses the same invariant parse as
                            ' TotalAmount, so the two amounts read the same text the same way.
                            .Parameters.Add(New OracleClient.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(aRRefundCreditCard.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsert = strSQLInsert + ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        End If

                        If aRRefundCreditCard.ExchangeRate <> "" Then
                            ' A rate sent as "1.3456" binds as 1.3456 whatever the machine
                            ' settings. A rate sent as "1,3456" is read with the comma as a group
                            ' separator and binds as 13456.
                            .Parameters.Add(New OracleClient.OracleParameter("ExchangeRate", Convert.ToDecimal(aRRefundCreditCard.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsert = strSQLInsert + ",ExchangeRate=:ExchangeRate"
                        End If

                        If aRRefundCreditCard.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CurrencyRef_ListID", aRRefundCreditCard.CurrencyRef_ListID))
                            strSQLInsert = strSQLInsert + ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        ' The currency reference and the two currency amounts are tested
                        ' independently. An update can change ExchangeRate while leaving the
                        ' stored currency ListID and FullName as they were.
                        If aRRefundCreditCard.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CurrencyRef_FullName", aRRefundCreditCard.CurrencyRef_FullName))
                            strSQLInsert = strSQLInsert + ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        ' ExternalGUID is bound as text exactly as received. It is not parsed as a
                        ' Guid, so whatever format arrives is passed to the database unchanged.
                        If aRRefundCreditCard.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("ExternalGUID", aRRefundCreditCard.ExternalGUID))
                            strSQLInsert = strSQLInsert + ",ExternalGUID=:ExternalGUID"
                        End If

                        ' Always written, even though no value is set. Oracle stores the empty
                        ' string as NULL, so every update clears LSData. The INSERT branch does
                        ' not name this column.
                        .Parameters.Add(New OracleClient.OracleParameter("LSData", ""))
                        ' LSData is the only field in the SET list with no emptiness test. That is
                        ' what guarantees at least one entry after Set, even for a record whose
                        ' other fields are all empty.
                        strSQLInsert = strSQLInsert + ",LSData=:LSData"

                        ' UserData follows the skip rule, unlike LSData. An update with an empty
                        ' UserData keeps the column's current value, while LSData is cleared on
                        ' every update.
                        If aRRefundCreditCard.UserData <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("UserData", aRRefundCreditCard.UserData))
                            strSQLInsert = strSQLInsert + ",UserData=:UserData"
                        End If

                        ' The WHERE clause and its parameter come last, so the TxnID placeholder
                        ' is also the last positional parameter.
                        .Parameters.Add(New OracleClient.OracleParameter("TxnID", If(aRRefundCreditCard.TxnID, "")))
                        ' If(TxnID, "") turns a Nothing TxnID into the empty string, which Oracle
                        ' compares as NULL. TxnID = NULL is never true, so such an UPDATE changes
                        ' no row.
                        strSQLInsert = strSQLInsert + " WHERE TxnID=:TxnID"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' For a record with only TimeCreated, TotalAmount and TxnID filled, the
                        ' text is "UPDATE arrefundcreditcard Set TimeCreated
                        ' =:TimeCreated,TotalAmount=:TotalAmount,LSData=:LSData WHERE
                        ' TxnID=:TxnID", with the four parameters added in that same order.
                        strSQLInsert = strSQLInsert.Replace("Set ,", "Set ")
                        ' The text is assigned once, in its final form, and is matched against the
                        ' parameter list only at execution. A placeholder without a parameter
                        ' makes ExecuteNonQuery throw into the Catch. A swapped order binds values
                        ' to the wrong columns without raising any error.
                        .CommandText = strSQLInsert
                    End With

                    'Call the non query execution
                    commandOracle.ExecuteNonQuery()
                    ' Counted once ExecuteNonQuery returns without an exception. The row count it
                    ' returns is not checked, so an UPDATE that matched no row still counts.
                    gRowsUpdated += 1
                Else

                    'Insert
                    strSQLInsertCol = ""	'Storing all the columns need to add to the INSERT SQL statement
                    ' Both lists are cleared here, not only where they are declared. Otherwise the
                    ' previous parent's insert would prefix this statement's columns and
                    ' placeholders.
                    strSQLInsertVal = ""	'Storing all the matching column values need to add to the INSERT SQL statement
                    ' The insert names only the fields that have a value. Every column left out
                    ' takes its table default or NULL.
                    strSQLInsert = "INSERT INTO arrefundcreditcard ( "
                    ' Each branch builds its own command rather than reusing the count command.
                    ' The count's TxnID parameter therefore never appears in this statement's
                    ' parameter list.
                    commandOracle = New OracleClient.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' TxnID is the first column and the only one without a leading comma.
                        ' Every later field appends ",Name" and ",:Name" together, so the column
                        ' list and the VALUES list stay aligned position by position.
                        If aRRefundCreditCard.TxnID <> "" Then
                            ' TxnID is the only field that can open the lists without a comma. If
                            ' it is empty, the first field present supplies a leading comma, for
                            ' example "( ,TimeCreated ) VALUES ( ,:TimeCreated )". Unlike the
                            ' UPDATE branch, no Replace follows this branch.
                            .Parameters.Add(New OracleClient.OracleParameter("TxnID", aRRefundCreditCard.TxnID))
                            strSQLInsertCol = strSQLInsertCol + "TxnID"
                            strSQLInsertVal = strSQLInsertVal + ":TxnID"
                        End If
                        If aRRefundCreditCard.TimeCreated <> "" Then
                            ' On the insert path, strSQLInsert holds only the "INSERT INTO
                            ' arrefundcreditcard ( " prefix until the final concatenation. A parse
                            ' failure here therefore logs that prefix without any column names.
                            .Parameters.Add(New OracleClient.OracleParameter("TimeCreated", Convert.ToDateTime(aRRefundCreditCard.TimeCreated)))
                            strSQLInsertCol = strSQLInsertCol + ",TimeCreated"
                            strSQLInsertVal = strSQLInsertVal + ",:TimeCreated"
                        End If

                        If aRRefundCreditCard.TimeModified <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("TimeModified", Convert.ToDateTime(aRRefundCreditCard.TimeModified)))
                            strSQLInsertCol = strSQLInsertCol + ",TimeModified"
                            strSQLInsertVal = strSQLInsertVal + ",:TimeModified"
                        End If

                        If aRRefundCreditCard.EditSequence <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("EditSequence", aRRefundCreditCard.EditSequence))
                            strSQLInsertCol = strSQLInsertCol + ",EditSequence"
                            strSQLInsertVal = strSQLInsertVal + ",:EditSequence"
                        End If

                        If aRRefundCreditCard.TxnNumber <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("TxnNumber", aRRefundCreditCard.TxnNumber))
                            strSQLInsertCol = strSQLInsertCol + ",TxnNumber"
                            strSQLInsertVal = strSQLInsertVal + ",:TxnNumber"
                        End If

                        If aRRefundCreditCard.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerRef_ListID", aRRefundCreditCard.CustomerRef_ListID))
                            strSQLInsertCol = strSQLInsertCol + ",CustomerRef_ListID"
                            strSQLInsertVal = strSQLInsertVal + ",:CustomerRef_ListID"
                        End If

                        If aRRefundCreditCard.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerRef_FullName", aRRefundCreditCard.CustomerRef_FullName))
                            strSQLInsertCol = strSQLInsertCol + ",CustomerRef_FullName"
                            strSQLInsertVal = strSQLInsertVal + ",:CustomerRef_FullName"
                        End If

                        If aRRefundCreditCard.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("RefundFromAccountRef_ListID", aRRefundCreditCard.RefundFromAccountRef_ListID))
                            strSQLInsertCol = strSQLInsertCol + ",RefundFromAccountRef_ListID"
                            strSQLInsertVal = strSQLInsertVal + ",:RefundFromAccountRef_ListID"
                        End If

                        If aRRefundCreditCard.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("RefundFromAccountRef_FullName", aRRefundCreditCard.RefundFromAccountRef_FullName))
                            strSQLInsertCol = strSQLInsertCol + ",RefundFromAccountRef_FullName"
                            strSQLInsertVal = strSQLInsertVal + ",:RefundFromAccountRef_FullName"
                        End If

                        If aRRefundCreditCard.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("ARAccountRef_ListID", aRRefundCreditCard.ARAccountRef_ListID))
                            strSQLInsertCol = strSQLInsertCol + ",ARAccountRef_ListID"
                            strSQLInsertVal = strSQLInsertVal + ",:ARAccountRef_ListID"
                        End If

                        If aRRefundCreditCard.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("ARAccountRef_FullName", aRRefundCreditCard.ARAccountRef_FullName))
                            strSQLInsertCol = strSQLInsertCol + ",ARAccountRef_FullName"
                            strSQLInsertVal = strSQLInsertVal + ",:ARAccountRef_FullName"
                        End If

                        If aRRefundCreditCard.TxnDate <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("TxnDate", Convert.ToDateTime(aRRefundCreditCard.TxnDate)))
                            strSQLInsertCol = strSQLInsertCol + ",TxnDate"
                            strSQLInsertVal = strSQLInsertVal + ",:TxnDate"
                        End If

                        If aRRefundCreditCard.RefNumber <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("RefNumber", aRRefundCreditCard.RefNumber))
                            strSQLInsertCol = strSQLInsertCol + ",RefNumber"
                            strSQLInsertVal = strSQLInsertVal + ",:RefNumber"
                        End If

                        If aRRefundCreditCard.TotalAmount <> "" Then
                            ' This is the same invariant parse as in the UPDATE branch, so both
                            ' paths store an identical value for the same TotalAmount text.
                            .Parameters.Add(New OracleClient.OracleParameter("TotalAmount", Convert.ToDecimal(aRRefundCreditCard.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertCol = strSQLInsertCol + ",TotalAmount"
                            strSQLInsertVal = strSQLInsertVal + ",:TotalAmount"
                        End If

                        If aRRefundCreditCard.Address_Addr1 <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Addr1", aRRefundCreditCard.Address_Addr1))
                            strSQLInsertCol = strSQLInsertCol + ",Address_Addr1"
                            strSQLInsertVal = strSQLInsertVal + ",:Address_Addr1"
                        End If

                        If aRRefundCreditCard.Address_Addr2 <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Addr2", aRRefundCreditCard.Address_Addr2))
                            strSQLInsertCol = strSQLInsertCol + ",Address_Addr2"
                            strSQLInsertVal = strSQLInsertVal + ",:Address_Addr2"
                        End If

                        If aRRefundCreditCard.Address_Addr3 <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Addr3", aRRefundCreditCard.Address_Addr3))
                            strSQLInsertCol = strSQLInsertCol + ",Address_Addr3"
                            strSQLInsertVal = strSQLInsertVal + ",:Address_Addr3"
                        End If

                        If aRRefundCreditCard.Address_Addr4 <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Addr4", aRRefundCreditCard.Address_Addr4))
                            strSQLInsertCol = strSQLInsertCol + ",Address_Addr4"
                            strSQLInsertVal = strSQLInsertVal + ",:Address_Addr4"
                        End If

                        If aRRefundCreditCard.Address_Addr5 <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Addr5", aRRefundCreditCard.Address_Addr5))
                            strSQLInsertCol = strSQLInsertCol + ",Address_Addr5"
                            strSQLInsertVal = strSQLInsertVal + ",:Address_Addr5"
                        End If

                        If aRRefundCreditCard.Address_City <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_City", aRRefundCreditCard.Address_City))
                            strSQLInsertCol = strSQLInsertCol + ",Address_City"
                            strSQLInsertVal = strSQLInsertVal + ",:Address_City"
                        End If

                        If aRRefundCreditCard.Address_State <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_State", aRRefundCreditCard.Address_State))
                            strSQLInsertCol = strSQLInsertCol + ",Address_State"
                            strSQLInsertVal = strSQLInsertVal + ",:Address_State"
                        End If

                        If aRRefundCreditCard.Address_PostalCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_PostalCode", aRRefundCreditCard.Address_PostalCode))
                            strSQLInsertCol = strSQLInsertCol + ",Address_PostalCode"
                            strSQLInsertVal = strSQLInsertVal + ",:Address_PostalCode"
                        End If

                        If aRRefundCreditCard.Address_Country <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Country", aRRefundCreditCard.Address_Country))
                            strSQLInsertCol = strSQLInsertCol + ",Address_Country"
                            strSQLInsertVal = strSQLInsertVal + ",:Address_Country"
                        End If

                        If aRRefundCreditCard.Address_Note <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Address_Note", aRRefundCreditCard.Address_Note))
                            strSQLInsertCol = strSQLInsertCol + ",Address_Note"
                            strSQLInsertVal = strSQLInsertVal + ",:Address_Note"
                        End If

                        If aRRefundCreditCard.PaymentMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("PaymentMethodRef_ListID", aRRefundCreditCard.PaymentMethodRef_ListID))
                            strSQLInsertCol = strSQLInsertCol + ",PaymentMethodRef_ListID"
                            strSQLInsertVal = strSQLInsertVal + ",:PaymentMethodRef_ListID"
                        End If

                        If aRRefundCreditCard.PaymentMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("PaymentMethodRef_FullName", aRRefundCreditCard.PaymentMethodRef_FullName))
                            strSQLInsertCol = strSQLInsertCol + ",PaymentMethodRef_FullName"
                            strSQLInsertVal = strSQLInsertVal + ",:PaymentMethodRef_FullName"
                        End If

                        If aRRefundCreditCard.Memo <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Memo", aRRefundCreditCard.Memo))
                            strSQLInsertCol = strSQLInsertCol + ",Memo"
                            strSQLInsertVal = strSQLInsertVal + ",:Memo"
                        End If

                        If aRRefundCreditCard.CCTII_CreditCardNumber <> "" Then
                            ' The card and result fields enter the insert as received text and in
                            ' the same relative order as in the UPDATE branch. A field added to
                            ' one branch usually needs its twin in the other.
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_CreditCardNumber", aRRefundCreditCard.CCTII_CreditCardNumber))
                            strSQLInsertCol = strSQLInsertCol + ",CCTII_CreditCardNumber"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTII_CreditCardNumber"
                        End If

                        If aRRefundCreditCard.CCTII_ExpirationMonth <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_ExpirationMonth", aRRefundCreditCard.CCTII_ExpirationMonth))
                            strSQLInsertCol = strSQLInsertCol + ",CCTII_ExpirationMonth"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTII_ExpirationMonth"
                        End If

                        If aRRefundCreditCard.CCTII_ExpirationYear <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_ExpirationYear", aRRefundCreditCard.CCTII_ExpirationYear))
                            strSQLInsertCol = strSQLInsertCol + ",CCTII_ExpirationYear"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTII_ExpirationYear"
                        End If

                        If aRRefundCreditCard.CCTII_NameOnCard <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_NameOnCard", aRRefundCreditCard.CCTII_NameOnCard))
                            strSQLInsertCol = strSQLInsertCol + ",CCTII_NameOnCard"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTII_NameOnCard"
                        End If

                        If aRRefundCreditCard.CCTII_CreditCardAddress <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_CreditCardAddress", aRRefundCreditCard.CCTII_CreditCardAddress))
                            strSQLInsertCol = strSQLInsertCol + ",CCTII_CreditCardAddress"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTII_CreditCardAddress"
                        End If

                        If aRRefundCreditCard.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_CreditCardPostalCode", aRRefundCreditCard.CCTII_CreditCardPostalCode))
                            strSQLInsertCol = strSQLInsertCol + ",CCTII_CreditCardPostalCode"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTII_CreditCardPostalCode"
                        End If

                        If aRRefundCreditCard.CCTII_CommercialCardCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_CommercialCardCode", aRRefundCreditCard.CCTII_CommercialCardCode))
                            strSQLInsertCol = strSQLInsertCol + ",CCTII_CommercialCardCode"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTII_CommercialCardCode"
                        End If

                        If aRRefundCreditCard.CCTII_TransactionMode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_TransactionMode", aRRefundCreditCard.CCTII_TransactionMode))
                            strSQLInsertCol = strSQLInsertCol + ",CCTII_TransactionMode"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTII_TransactionMode"
                        End If

                        If aRRefundCreditCard.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTII_CreditCardTxnType", aRRefundCreditCard.CCTII_CreditCardTxnType))
                            strSQLInsertCol = strSQLInsertCol + ",CCTII_CreditCardTxnType"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTII_CreditCardTxnType"
                        End If

                        If aRRefundCreditCard.CCTRI_ResultCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_ResultCode", aRRefundCreditCard.CCTRI_ResultCode))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_ResultCode"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_ResultCode"
                        End If

                        If aRRefundCreditCard.CCTRI_ResultMessage <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_ResultMessage", aRRefundCreditCard.CCTRI_ResultMessage))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_ResultMessage"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_ResultMessage"
                        End If

                        If aRRefundCreditCard.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_CreditCardTransID", aRRefundCreditCard.CCTRI_CreditCardTransID))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_CreditCardTransID"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_CreditCardTransID"
                        End If

                        If aRRefundCreditCard.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_MerchantAccountNumber", aRRefundCreditCard.CCTRI_MerchantAccountNumber))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_MerchantAccountNumber"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_MerchantAccountNumber"
                        End If

                        If aRRefundCreditCard.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_AuthorizationCode", aRRefundCreditCard.CCTRI_AuthorizationCode))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_AuthorizationCode"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_AuthorizationCode"
                        End If

                        If aRRefundCreditCard.CCTRI_AVSStreet <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_AVSStreet", aRRefundCreditCard.CCTRI_AVSStreet))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_AVSStreet"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_AVSStreet"
                        End If

                        If aRRefundCreditCard.CCTRI_AVSZip <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_AVSZip", aRRefundCreditCard.CCTRI_AVSZip))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_AVSZip"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_AVSZip"
                        End If

                        If aRRefundCreditCard.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_CardSecurityCodeMatch", aRRefundCreditCard.CCTRI_CardSecurityCodeMatch))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_CardSecurityCodeMatch"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_CardSecurityCodeMatch"
                        End If

                        If aRRefundCreditCard.CCTRI_ReconBatchID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_ReconBatchID", aRRefundCreditCard.CCTRI_ReconBatchID))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_ReconBatchID"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_ReconBatchID"
                        End If

                        If aRRefundCreditCard.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_PaymentGroupingCode", aRRefundCreditCard.CCTRI_PaymentGroupingCode))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_PaymentGroupingCode"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_PaymentGroupingCode"
                        End If

                        If aRRefundCreditCard.CCTRI_PaymentStatus <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_PaymentStatus", aRRefundCreditCard.CCTRI_PaymentStatus))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_PaymentStatus"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_PaymentStatus"
                        End If

                        If aRRefundCreditCard.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(aRRefundCreditCard.CCTRI_TxnAuthorizationTime)))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_TxnAuthorizationTime"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_TxnAuthorizationTime"
                        End If

                        If aRRefundCreditCard.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_TxnAuthorizationStamp", aRRefundCreditCard.CCTRI_TxnAuthorizationStamp))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_TxnAuthorizationStamp"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_TxnAuthorizationStamp"
                        End If

                        If aRRefundCreditCard.CCTRI_ClientTransID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CCTRI_ClientTransID", aRRefundCreditCard.CCTRI_ClientTransID))
                            strSQLInsertCol = strSQLInsertCol + ",CCTRI_ClientTransID"
                            strSQLInsertVal = strSQLInsertVal + ",:CCTRI_ClientTransID"
                        End If

                        If aRRefundCreditCard.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(aRRefundCreditCard.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertCol = strSQLInsertCol + ",TotalAmountInHomeCurrency"
                            strSQLInsertVal = strSQLInsertVal + ",:TotalAmountInHomeCurrency"
                        End If

                        If aRRefundCreditCard.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("ExchangeRate", Convert.ToDecimal(aRRefundCreditCard.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertCol = strSQLInsertCol + ",ExchangeRate"
                            strSQLInsertVal = strSQLInsertVal + ",:ExchangeRate"
                        End If

                        If aRRefundCreditCard.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CurrencyRef_ListID", aRRefundCreditCard.CurrencyRef_ListID))
                            strSQLInsertCol = strSQLInsertCol + ",CurrencyRef_ListID"
                            strSQLInsertVal = strSQLInsertVal + ",:CurrencyRef_ListID"
                        End If

                        If aRRefundCreditCard.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CurrencyRef_FullName", aRRefundCreditCard.CurrencyRef_FullName))
                            strSQLInsertCol = strSQLInsertCol + ",CurrencyRef_FullName"
                            strSQLInsertVal = strSQLInsertVal + ",:CurrencyRef_FullName"
                        End If

                        If aRRefundCreditCard.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("ExternalGUID", aRRefundCreditCard.ExternalGUID))
                            strSQLInsertCol = strSQLInsertCol + ",ExternalGUID"
                            strSQLInsertVal = strSQLInsertVal + ",:ExternalGUID"
                        End If

                        ' With every field filled, the insert names TxnID plus the same fields as
                        ' the UPDATE's SET list, apart from LSData. TxnID moves from the WHERE
                        ' clause to the front of the column list.
                        If aRRefundCreditCard.UserData <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("UserData", aRRefundCreditCard.UserData))
                            strSQLInsertCol = strSQLInsertCol + ",UserData"
                            strSQLInsertVal = strSQLInsertVal + ",:UserData"
                        End If

                        ' With only TxnID and Memo set, this yields "INSERT INTO
                        ' arrefundcreditcard ( TxnID,Memo ) VALUES ( :TxnID,:Memo )".
                        strSQLInsert = strSQLInsert + strSQLInsertCol + " ) VALUES ( " + strSQLInsertVal + " )"


                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' Once this assignment runs, a failure in ExecuteNonQuery logs the full
                        ' INSERT text with its placeholder names, but not the values bound to
                        ' them.
                        .CommandText = strSQLInsert


                    End With

                    'Call the non query execution
                    commandOracle.ExecuteNonQuery()
                    ' Counted only after the insert returns without an exception.
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' strSQLInsert holds the last text built. If a conversion fails mid-build, it is
                ' this record's partial statement. If the count query fails, it is still the
                ' previous record's statement, or empty on the first record.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + aRRefundCreditCard.TxnID + ". " & strSQLInsert & " " & ex.Message, gMyName, False)
                ' A failed record is both logged and recorded through NewError, then the loop
                ' moves on. Records already written earlier in the loop are not touched.
                NewError(TableNameQB, "Populating Oracle ", ex.Message, aRRefundCreditCard.TxnID, Nothing)
            Finally
                ' This runs on success, on failure and on the cancel Return alike. After a normal
                ' write it disposes the UPDATE or INSERT command; after a failed count query it
                ' disposes the count command.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
            End Try
        Next

        'Populate sub table data

        For Each aRRefundCreditCard As ARRefundCreditCard In _aRRefundCreditCardtList

            ' This second pass walks the full list again. It includes records whose parent write
            ' failed in the first pass, and their applied-to lines are still written. The flag is
            ' tested per record; when it is False, every record is skipped.
            If gSupportSubTablesPopulate = False Then
                Continue For
            End If
            ' A record with no applied-to lines gets only the delete of the child rows stored
            ' earlier for its TxnID.
            If aRRefundCreditCard.appliedToTxnRetList.Count <= 0 Then
                ' This delete comes before the cancel check below. While gCancel is set, each
                ' record with no lines still has its delete run, until the first record that has
                ' lines triggers the Return.
                DeleteChildRecordFromDB("appliedtotxnret", aRRefundCreditCard.TxnID)
                Continue For
            End If
            ' Cancel is checked per parent record, not per child line. Parents already handled in
            ' this pass keep their newly written child rows.
            If gCancel Then
                RaiseEvent CancelEvent()
                ' Return ends the method before this parent's delete has run, so its old child
                ' rows stay as they were. Every parent later in the list keeps its old rows as
                ' well.
                Return
            End If

            'First delete all existing child records for the current  Transaction ID
            DeleteChildRecordFromDB("appliedtotxnret", aRRefundCreditCard.TxnID)

            ' Child rows are replaced wholesale: the delete above runs before any insert. A line
            ' whose insert fails below is gone from the table rather than kept at its old value.
            RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
            ' Progress restarts for each parent and counts against that record's own child total.
            ' For example, three lines report 1/3, 2/3 and 3/3. These events take the place of the
            ' gRecordSent/gtotalRecord figures sent in the first pass.
            Dim recordSent As Int64 = 0
            ' The list's Integer Count is widened to Int64 so the total has the same type as
            ' recordSent in the event.
            Dim totalRecord As Int64 = aRRefundCreditCard.appliedToTxnRetList.Count
            ' There is no cancel check inside this loop. Once a parent's lines start, all of them
            ' are attempted even if gCancel is set in the meantime.
            For Each appliedToTxnRet As AppliedToTxnRet In aRRefundCreditCard.appliedToTxnRetList
                Try
                    ' As in the first pass, the line is counted before its insert runs, so a
                    ' failing line still advances the progress.
                    recordSent += 1
                    RaiseEvent RecordEvent(recordSent, totalRecord)

                    'Insert
                    strSQLInsertCol = ""	'Storing all the columns need to add to the INSERT SQL statement
                    strSQLInsertVal = ""	'Storing all the matching column values need to add to the INSERT SQL statement
                    ' Same pattern as the parent insert: only non-empty fields are listed. TxnID
                    ' here comes from appliedToTxnRet, not from the parent record.
                    strSQLInsert = "INSERT INTO appliedtotxnret ( "
                    ' Each line gets its own command, disposed in the Finally below. No parameter
                    ' from the previous line remains on it when this line's values are added.
                    commandOracle = New OracleClient.OracleCommand
                    With commandOracle
                        .Parameters.Clear()


                        ' TxnID again leads without a comma, and each later field appends its
                        ' column and placeholder together so both lists stay in step.
                        If appliedToTxnRet.TxnID <> "" Then
                            ' As in the parent insert, an empty child TxnID leaves the first
                            ' present field to start both lists with a comma, for example "(
                            ' ,TxnType ) VALUES ( ,:TxnType )".
                            .Parameters.Add(New OracleClient.OracleParameter("TxnID", appliedToTxnRet.TxnID))
                            strSQLInsertCol = strSQLInsertCol + "TxnID"
                            strSQLInsertVal = strSQLInsertVal + ":TxnID"
                        End If
                        If appliedToTxnRet.TxnType <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("TxnType", appliedToTxnRet.TxnType))
                            strSQLInsertCol = strSQLInsertCol + ",TxnType"
                            strSQLInsertVal = strSQLInsertVal + ",:TxnType"
                        End If

                        If appliedToTxnRet.TxnDate <> "" Then
                            ' The child TxnDate uses the current-culture parse. A failure drops
                            ' only this line; the later lines of the same parent are still
                            ' inserted.
                            .Parameters.Add(New OracleClient.OracleParameter("TxnDate", Convert.ToDateTime(appliedToTxnRet.TxnDate)))
                            strSQLInsertCol = strSQLInsertCol + ",TxnDate"
                            strSQLInsertVal = strSQLInsertVal + ",:TxnDate"
                        End If

                        If appliedToTxnRet.RefNumber <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("RefNumber", appliedToTxnRet.RefNumber))
                            strSQLInsertCol = strSQLInsertCol + ",RefNumber"
                            strSQLInsertVal = strSQLInsertVal + ",:RefNumber"
                        End If

                        If appliedToTxnRet.BalanceRemaining <> "" Then
                            ' BalanceRemaining, CreditRemaining, the two home-currency amounts,
                            ' Amount and DiscountAmount all use the invariant parse. For example,
                            ' "250.00" binds as 250.00 and "-5" as -5.
                            .Parameters.Add(New OracleClient.OracleParameter("BalanceRemaining", Convert.ToDecimal(appliedToTxnRet.BalanceRemaining, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertCol = strSQLInsertCol + ",BalanceRemaining"
                            strSQLInsertVal = strSQLInsertVal + ",:BalanceRemaining"
                        End If

                        If appliedToTxnRet.CreditRemaining <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CreditRemaining", Convert.ToDecimal(appliedToTxnRet.CreditRemaining, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertCol = strSQLInsertCol + ",CreditRemaining"
                            strSQLInsertVal = strSQLInsertVal + ",:CreditRemaining"
                        End If

                        If appliedToTxnRet.CreditRemainingInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(appliedToTxnRet.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertCol = strSQLInsertCol + ",CreditRemainingInHomeCurrency"
                            strSQLInsertVal = strSQLInsertVal + ",:CreditRemainingInHomeCurrency"
                        End If

                        If appliedToTxnRet.RefundAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("RefundAmountInHomeCurrency", Convert.ToDecimal(appliedToTxnRet.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertCol = strSQLInsertCol + ",RefundAmountInHomeCurrency"
                            strSQLInsertVal = strSQLInsertVal + ",:RefundAmountInHomeCurrency"
                        End If

                        If appliedToTxnRet.Amount <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("Amount", Convert.ToDecimal(appliedToTxnRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertCol = strSQLInsertCol + ",Amount"
                            strSQLInsertVal = strSQLInsertVal + ",:Amount"
                        End If

                        If appliedToTxnRet.DiscountAmount <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("DiscountAmount", Convert.ToDecimal(appliedToTxnRet.DiscountAmount, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertCol = strSQLInsertCol + ",DiscountAmount"
                            strSQLInsertVal = strSQLInsertVal + ",:DiscountAmount"
                        End If

                        ' The discount account and class references are bound as text. Each ListID
                        ' and FullName is written only when it is present.
                        If appliedToTxnRet.DiscountAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("DiscountAccountRef_ListID", appliedToTxnRet.DiscountAccountRef_ListID))
                            strSQLInsertCol = strSQLInsertCol + ",DiscountAccountRef_ListID"
                            strSQLInsertVal = strSQLInsertVal + ",:DiscountAccountRef_ListID"
                        End If

                        If appliedToTxnRet.DiscountAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("DiscountAccountRef_FullName", appliedToTxnRet.DiscountAccountRef_FullName))
                            strSQLInsertCol = strSQLInsertCol + ",DiscountAccountRef_FullName"
                            strSQLInsertVal = strSQLInsertVal + ",:DiscountAccountRef_FullName"
                        End If

                        If appliedToTxnRet.DiscountClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("DiscountClassRef_ListID", appliedToTxnRet.DiscountClassRef_ListID))
                            strSQLInsertCol = strSQLInsertCol + ",DiscountClassRef_ListID"
                            strSQLInsertVal = strSQLInsertVal + ",:DiscountClassRef_ListID"
                        End If

                        If appliedToTxnRet.DiscountClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("DiscountClassRef_FullName", appliedToTxnRet.DiscountClassRef_FullName))
                            strSQLInsertCol = strSQLInsertCol + ",DiscountClassRef_FullName"
                            strSQLInsertVal = strSQLInsertVal + ",:DiscountClassRef_FullName"
                        End If

                        ' PARENT_IDKEY is taken from appliedToTxnRet as it stands. Nothing in this
                        ' method sets it from the parent record.
                        If appliedToTxnRet.PARENT_IDKEY <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("PARENT_IDKEY", appliedToTxnRet.PARENT_IDKEY))
                            strSQLInsertCol = strSQLInsertCol + ",PARENT_IDKEY"
                            strSQLInsertVal = strSQLInsertVal + ",:PARENT_IDKEY"
                        End If
                        ' The test is made on SeqNum's text form, but the parameter receives
                        ' SeqNum itself. What ODP.NET binds is therefore SeqNum's own value, not
                        ' the string used in the test.
                        If appliedToTxnRet.SeqNum.ToString() <> "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("SeqNum", appliedToTxnRet.SeqNum))
                            strSQLInsertCol = strSQLInsertCol + ",SeqNum"
                            strSQLInsertVal = strSQLInsertVal + ",:SeqNum"
                        End If

                        ' With TxnID, Amount and SeqNum set, this yields "INSERT INTO
                        ' appliedtotxnret ( TxnID,Amount,SeqNum ) VALUES ( :TxnID,:Amount,:SeqNum
                        ' )".
                        strSQLInsert = strSQLInsert + strSQLInsertCol + " ) VALUES ( " + strSQLInsertVal + " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' Here strSQLInsert is fully assembled before execution, so a failing
                        ' insert logs the complete text. Only a parse failure above leaves just
                        ' the "INSERT INTO appliedtotxnret ( " prefix in it.
                        .CommandText = strSQLInsert

                    End With

                    'Call the non query execution
                    commandOracle.ExecuteNonQuery()


                Catch ex As Exception
                    ' A failing line is logged under its own TxnID, not the parent's, and the loop
                    ' continues with the next line of the same parent.
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + appliedToTxnRet.TxnID + ". " & strSQLInsert & " " & ex.Message, gMyName, False)
                    ' The error is filed under the literal name "AppliedToTxnRet", while the
                    ' parent loop files its errors under TableNameQB.
                    NewError("AppliedToTxnRet", "Populating Oracle ", ex.Message, appliedToTxnRet.TxnID, Nothing)
                Finally
                    ' Each line's command is disposed whether its insert succeeded or threw,
                    ' before the next line creates its own.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                End Try
            Next
        Next

    End Sub
#End Region

End Class
