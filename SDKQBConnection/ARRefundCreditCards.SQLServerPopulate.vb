' Copies a list of credit-card refund transactions into SQL Server through the shared connection
' oConnSQL: one row per refund in arrefundcreditcard, and one row per applied-to entry in
' appliedtotxnret. The first pass counts rows with the same TxnID and then chooses between an
' UPDATE and an INSERT. Each statement is built only from the fields whose string is not empty,
' and each value is bound as a parameter converted to a date, integer or decimal where the column
' needs one. A second pass replaces each refund's child rows by deleting what is stored under the
' refund's TxnID and then inserting the current entries. Progress and cancellation go out through
' StatusEvent, RecordEvent and CancelEvent, with gCancel polled between items, and a row whose
' statement throws inside a Try is logged and passed to NewError while the loop continues.
Imports System.Data.SqlClient
Imports QBFC13Lib
Imports Enumerations

Partial Public Class ARRefundCreditCards

    '**********************************************************************
    'Populate Database
    '**********************************************************************
    Private Sub SQLServerPopulate(ByVal _aRRefundCreditCardtList As List(Of ARRefundCreditCard))
        ' selectText holds only the existence query, and it is rebuilt each time a record runs the
        ' lookup.
        Dim selectText As String = ""
        ' commandText is shared by the parent UPDATE, the parent INSERT and the child INSERT. Each
        ' path resets it to its own prefix, and each Catch logs whatever it holds at the moment of
        ' failure, which can be a statement only partly built.
        Dim commandText As String = ""
        ' fieldString and valueString grow in step, one column and one parameter at a time, so an
        ' INSERT's column list and VALUES list have the same count and the same order.
        Dim fieldString As String = ""
        ' valueString mirrors fieldString with each name prefixed by @. For example, fieldString
        ' "TxnID,TimeCreated" is paired with valueString "@TxnID,@TimeCreated".
        Dim valueString As String = ""

        'Check for existing record
        Dim recordCount As Object = 0

        ' First pass writes the parent row for each record in list order. Each record sits in its
        ' own Try, so a parse failure or a SQL error on one refund is logged and the loop moves on
        ' to the next.
        For Each record In _aRRefundCreditCardtList
            Try

                ' gCancel is checked before any database work for the current record. A cancel
                ' leaves earlier records written, stops before this one, and through Exit Sub also
                ' skips the whole child-table pass.
                If gCancel = True Then
                    ' CancelEvent is raised before leaving, so listeners learn that the run
                    ' stopped part way rather than finished.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The status text is raised once per record. RecordEvent then reports gRecordSent
                ' against gtotalRecord, and since neither is reset in this method, the count
                ' continues from whatever value it had on entry.
                RaiseEvent StatusEvent("Sending to database: ARRefundCreditCard")
                ' The counter rises before the write, so a record that later fails in the Catch is
                ' still counted as sent.
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check if this record exist in db
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The count is refreshed only when one of these conditions holds. Otherwise no
                    ' lookup runs, and recordCount keeps its value from the declaration or from an
                    ' earlier record. That value is 0 unless a previous lookup changed it, and
                    ' with 0 the record takes the INSERT path.
                    selectText = "SELECT COUNT(*) FROM arrefundcreditcard WHERE TxnID = @TxnID"
                    ' commandSQL is not declared in this method, so the lookup and every later
                    ' write share one command variable that is reassigned for each statement.
                    commandSQL = New SqlCommand(selectText, oConnSQL)
                    ' If(record.TxnID, "") turns a Nothing TxnID into an empty string, so
                    ' AddWithValue always receives a string and the lookup still runs.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(record.TxnID, ""))
                    ' ExecuteScalar returns the single COUNT(*) cell as an Object. Because
                    ' recordCount is an Object, the test below compares it with 0 through late
                    ' binding rather than a typed comparison.
                    recordCount = commandSQL.ExecuteScalar
                    ' The lookup command is disposed right away, so the UPDATE or INSERT below
                    ' always builds on a new SqlCommand.
                    commandSQL.Dispose()
                End If

                ' Any positive count takes the UPDATE path. For example, two stored rows with the
                ' same TxnID give 2, and both are updated by the WHERE clause, while 0 falls
                ' through to INSERT.
                If recordCount > 0 Then
                    'Update
                    commandText = "UPDATE arrefundcreditcard Set "
                    ' A new command is made for each record. Each non-empty field adds one
                    ' parameter and one SET item in the same order, and an empty field is left
                    ' out, so an UPDATE never overwrites a stored column with a blank.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET item written without a leading comma. When
                        ' it is empty the text reads "Set ,TimeModified=...", and the Replace
                        ' before execution removes that stray comma.
                        If record.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, unlike the
                            ' amounts below, so the date text must be in a form that culture
                            ' accepts. A value it cannot read throws and sends the whole record to
                            ' the Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            commandText += "TimeCreated =@TimeCreated"
                        End If

                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            commandText += ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is bound as the string it arrives as, with no conversion.
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            commandText += ",EditSequence=@EditSequence"
                        End If

                        If record.TxnNumber <> "" Then
                            ' Integer.Parse also rejects a fractional form: "12" binds as 12,
                            ' while "12.0" throws and the record is skipped through the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(record.TxnNumber))
                            commandText += ",TxnNumber=@TxnNumber"
                        End If


                        ' The ListID and FullName halves of each reference are tested separately.
                        ' A record carrying only one of them updates that column and keeps the
                        ' stored value of the other.
                        If record.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", record.CustomerRef_ListID)
                            commandText += ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If record.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", record.CustomerRef_FullName)
                            commandText += ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If


                        ' The refund-from account reference follows the same two-column rule as
                        ' the customer reference above.
                        If record.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", record.RefundFromAccountRef_ListID)
                            commandText += ",RefundFromAccountRef_ListID=@RefundFromAccountRef_ListID"
                        End If
                        If record.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", record.RefundFromAccountRef_FullName)
                            commandText += ",RefundFromAccountRef_FullName=@RefundFromAccountRef_FullName"
                        End If


                        ' The A/R account reference is handled the same way, one column per
                        ' non-empty half.
                        If record.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", record.ARAccountRef_ListID)
                            commandText += ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If
                        If record.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", record.ARAccountRef_FullName)
                            commandText += ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If


                        ' TxnDate goes through the same current-culture date conversion as
                        ' TimeCreated, so an unreadable date fails the whole record, not just this
                        ' column.
                        If record.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(record.TxnDate))
                            commandText += ",TxnDate=@TxnDate"
                        End If

                        ' RefNumber stays text even when it looks numeric, so a leading zero such
                        ' as "007" is kept.
                        If record.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", record.RefNumber)
                            commandText += ",RefNumber=@RefNumber"
                        End If

                        If record.TotalAmount <> "" Then
                            ' Amounts are converted to Decimal before binding, so AddWithValue
                            ' sends a decimal parameter rather than text. The parse follows the
                            ' invariant culture's decimal separator, so "1.50" reads the same on
                            ' every machine.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(record.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            commandText += ",TotalAmount=@TotalAmount"
                        End If

                        ' Each address property maps to a column of the same name. A new address
                        ' column has to be added both here and in the INSERT branch, with the same
                        ' parameter name in each.
                        If record.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", record.Address_Addr1)
                            commandText += ",Address_Addr1=@Address_Addr1"
                        End If

                        If record.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", record.Address_Addr2)
                            commandText += ",Address_Addr2=@Address_Addr2"
                        End If

                        If record.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", record.Address_Addr3)
                            commandText += ",Address_Addr3=@Address_Addr3"
                        End If

                        If record.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", record.Address_Addr4)
                            commandText += ",Address_Addr4=@Address_Addr4"
                        End If

                        If record.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", record.Address_Addr5)
                            commandText += ",Address_Addr5=@Address_Addr5"
                        End If

                        If record.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", record.Address_City)
                            commandText += ",Address_City=@Address_City"
                        End If

                        If record.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", record.Address_State)
                            commandText += ",Address_State=@Address_State"
                        End If

                        If record.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", record.Address_PostalCode)
                            commandText += ",Address_PostalCode=@Address_PostalCode"
                        End If

                        If record.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", record.Address_Country)
                            commandText += ",Address_Country=@Address_Country"
                        End If

                        If record.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", record.Address_Note)
                            commandText += ",Address_Note=@Address_Note"
                        End If


                        ' The payment-method reference again writes its ListID and FullName halves
                        ' independently.
                        If record.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", record.PaymentMethodRef_ListID)
                            commandText += ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If
                        If record.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", record.PaymentMethodRef_FullName)
                            commandText += ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If

                        ' Memo is written as given, and an empty memo leaves the stored memo
                        ' unchanged.
                        If record.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", record.Memo)
                            commandText += ",Memo=@Memo"
                        End If

                        ' Card details are bound as plain string parameters like every other text
                        ' field, and nothing in this method masks or shortens them.
                        If record.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", record.CCTII_CreditCardNumber)
                            commandText += ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If

                        If record.CCTII_ExpirationMonth <> "" Then
                            ' Expiration month and year are parsed to integers, so a month given
                            ' as "07" is stored as 7.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(record.CCTII_ExpirationMonth))
                            commandText += ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If

                        If record.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(record.CCTII_ExpirationYear))
                            commandText += ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If

                        If record.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", record.CCTII_NameOnCard)
                            commandText += ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If

                        If record.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", record.CCTII_CreditCardAddress)
                            commandText += ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If

                        If record.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", record.CCTII_CreditCardPostalCode)
                            commandText += ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If

                        If record.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", record.CCTII_CommercialCardCode)
                            commandText += ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If

                        If record.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", record.CCTII_TransactionMode)
                            commandText += ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If

                        If record.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", record.CCTII_CreditCardTxnType)
                            commandText += ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If

                        ' Result code, payment grouping code and authorization stamp are the
                        ' integer columns of the result block. The other result fields stay text.
                        If record.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(record.CCTRI_ResultCode))
                            commandText += ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If

                        ' Result message, transaction IDs, authorization code and the AVS and
                        ' security-code results are copied as strings without parsing.
                        If record.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", record.CCTRI_ResultMessage)
                            commandText += ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If

                        If record.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", record.CCTRI_CreditCardTransID)
                            commandText += ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If

                        If record.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", record.CCTRI_MerchantAccountNumber)
                            commandText += ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If

                        If record.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", record.CCTRI_AuthorizationCode)
                            commandText += ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If

                        If record.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", record.CCTRI_AVSStreet)
                            commandText += ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If

                        If record.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", record.CCTRI_AVSZip)
                            commandText += ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If

                        If record.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", record.CCTRI_CardSecurityCodeMatch)
                            commandText += ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If

                        If record.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", record.CCTRI_ReconBatchID)
                            commandText += ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If

                        ' The payment grouping code is parsed with Integer.Parse, so a non-numeric
                        ' value throws and the record lands in the Catch.
                        If record.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(record.CCTRI_PaymentGroupingCode))
                            commandText += ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If

                        If record.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", record.CCTRI_PaymentStatus)
                            commandText += ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If

                        If record.CCTRI_TxnAuthorizationTime <> "" Then
                            ' The authorization time goes through the same date conversion as
                            ' TxnDate, while the stamp that follows is parsed as an integer.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(record.CCTRI_TxnAuthorizationTime))
                            commandText += ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If

                        If record.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(record.CCTRI_TxnAuthorizationStamp))
                            commandText += ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If

                        If record.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", record.CCTRI_ClientTransID)
                            commandText += ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If

                        ' The home-currency amount and the exchange rate use the same decimal
                        ' conversion as TotalAmount. For example, an exchange rate of "0.75" is
                        ' bound as decimal 0.75.
                        If record.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(record.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            commandText += ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        If record.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(record.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            commandText += ",ExchangeRate=@ExchangeRate"
                        End If

                        ' The currency reference keeps the same two-column pattern as the other
                        ' references.
                        If record.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", record.CurrencyRef_ListID)
                            commandText += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If record.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", record.CurrencyRef_FullName)
                            commandText += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' ExternalGUID is bound as text, and its format is not checked here.
                        If record.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", record.ExternalGUID)
                            commandText += ",ExternalGUID=@ExternalGUID"
                        End If

                        ' LSData is added on every update whatever the record holds, so each
                        ' refresh sets that column to an empty string. The INSERT branch never
                        ' writes it.
                        .Parameters.AddWithValue("@LSData", "")
                        commandText += ",LSData=@LSData"

                        ' UserData is written only when present, so a stored value survives a
                        ' refresh whose record carries none.
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            commandText += ",UserData=@UserData"
                        End If


                        'WHERE
                        ' The row is matched on the same TxnID that the count lookup used
                        ' above.
                        .Parameters.AddWithValue("@TxnID", If(record.TxnID, ""))
                        commandText += " WHERE TxnID=@TxnID"

                        ' The connection is attached but not opened here. SqlCommand needs an open
                        ' connection to execute, so oConnSQL must already be open when this method
                        ' runs.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' Replace matches the exact text "Set ,", so the casing and spacing of the
                        ' "UPDATE arrefundcreditcard Set " prefix must stay as they are for the
                        ' stray comma to be removed.
                        commandText = commandText.Replace("Set ,", "Set ")
                        .CommandText = commandText
                    End With
                    ' The affected-row count from ExecuteNonQuery is not read, so gRowsUpdated
                    ' rises by one per record however many rows the WHERE matched.
                    commandSQL.ExecuteNonQuery()
                    GlobalVariable.gRowsUpdated += 1
                Else
                    ' Both lists are method-level, so they are cleared here. Otherwise a second
                    ' INSERT would start with the previous record's columns.
                    fieldString = ""
                    valueString = ""
                    commandText = "INSERT INTO arrefundcreditcard ( "

                    ' A new command is built for the INSERT, and each non-empty field adds one
                    ' parameter, one column name and one @ name, all in the same order.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID comes first without a comma, and every later column adds its comma
                        ' before its name. The lists therefore read "TxnID,TimeCreated,..." in
                        ' that order.
                        If record.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", record.TxnID)
                            fieldString += "TxnID"
                            valueString += "@TxnID"
                        End If

                        If record.TimeCreated <> "" Then
                            ' Dates use the same current-culture conversion as in the UPDATE
                            ' branch, so one unreadable date stops this record's INSERT.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            fieldString += ",TimeCreated"
                            valueString += ",@TimeCreated"
                        End If

                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            fieldString += ",TimeModified"
                            valueString += ",@TimeModified"
                        End If

                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            fieldString += ",EditSequence"
                            valueString += ",@EditSequence"
                        End If

                        If record.TxnNumber <> "" Then
                            ' TxnNumber is parsed to an integer exactly as in the UPDATE branch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(record.TxnNumber))
                            fieldString += ",TxnNumber"
                            valueString += ",@TxnNumber"
                        End If


                        ' Reference halves are inserted independently, so a new row can hold a
                        ' ListID with a NULL or default FullName, whichever the table defines for
                        ' an omitted column.
                        If record.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", record.CustomerRef_ListID)
                            fieldString += ",CustomerRef_ListID"
                            valueString += ",@CustomerRef_ListID"
                        End If
                        If record.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", record.CustomerRef_FullName)
                            fieldString += ",CustomerRef_FullName"
                            valueString += ",@CustomerRef_FullName"
                        End If


                        If record.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", record.RefundFromAccountRef_ListID)
                            fieldString += ",RefundFromAccountRef_ListID"
                            valueString += ",@RefundFromAccountRef_ListID"
                        End If
                        If record.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", record.RefundFromAccountRef_FullName)
                            fieldString += ",RefundFromAccountRef_FullName"
                            valueString += ",@RefundFromAccountRef_FullName"
                        End If


                        If record.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", record.ARAccountRef_ListID)
                            fieldString += ",ARAccountRef_ListID"
                            valueString += ",@ARAccountRef_ListID"
                        End If
                        If record.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", record.ARAccountRef_FullName)
                            fieldString += ",ARAccountRef_FullName"
                            valueString += ",@ARAccountRef_FullName"
                        End If


                        ' TxnDate and RefNumber follow the same conversions as in the UPDATE
                        ' branch, a date and a string.
                        If record.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(record.TxnDate))
                            fieldString += ",TxnDate"
                            valueString += ",@TxnDate"
                        End If

                        If record.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", record.RefNumber)
                            fieldString += ",RefNumber"
                            valueString += ",@RefNumber"
                        End If

                        If record.TotalAmount <> "" Then
                            ' The amount uses the invariant decimal parse described for the UPDATE
                            ' branch.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(record.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            fieldString += ",TotalAmount"
                            valueString += ",@TotalAmount"
                        End If

                        ' Address columns mirror the UPDATE list one for one. An omitted column
                        ' takes the table's default because it is not named in the statement.
                        If record.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", record.Address_Addr1)
                            fieldString += ",Address_Addr1"
                            valueString += ",@Address_Addr1"
                        End If

                        If record.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", record.Address_Addr2)
                            fieldString += ",Address_Addr2"
                            valueString += ",@Address_Addr2"
                        End If

                        If record.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", record.Address_Addr3)
                            fieldString += ",Address_Addr3"
                            valueString += ",@Address_Addr3"
                        End If

                        If record.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", record.Address_Addr4)
                            fieldString += ",Address_Addr4"
                            valueString += ",@Address_Addr4"
                        End If

                        If record.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", record.Address_Addr5)
                            fieldString += ",Address_Addr5"
                            valueString += ",@Address_Addr5"
                        End If

                        If record.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", record.Address_City)
                            fieldString += ",Address_City"
                            valueString += ",@Address_City"
                        End If

                        If record.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", record.Address_State)
                            fieldString += ",Address_State"
                            valueString += ",@Address_State"
                        End If

                        If record.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", record.Address_PostalCode)
                            fieldString += ",Address_PostalCode"
                            valueString += ",@Address_PostalCode"
                        End If

                        If record.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", record.Address_Country)
                            fieldString += ",Address_Country"
                            valueString += ",@Address_Country"
                        End If

                        If record.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", record.Address_Note)
                            fieldString += ",Address_Note"
                            valueString += ",@Address_Note"
                        End If


                        ' The payment-method reference and the memo are inserted only when their
                        ' strings are non-empty.
                        If record.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", record.PaymentMethodRef_ListID)
                            fieldString += ",PaymentMethodRef_ListID"
                            valueString += ",@PaymentMethodRef_ListID"
                        End If
                        If record.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", record.PaymentMethodRef_FullName)
                            fieldString += ",PaymentMethodRef_FullName"
                            valueString += ",@PaymentMethodRef_FullName"
                        End If

                        If record.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", record.Memo)
                            fieldString += ",Memo"
                            valueString += ",@Memo"
                        End If

                        ' Card information fields are inserted as text, except for the month and
                        ' year, which are parsed to integers.
                        If record.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", record.CCTII_CreditCardNumber)
                            fieldString += ",CCTII_CreditCardNumber"
                            valueString += ",@CCTII_CreditCardNumber"
                        End If

                        If record.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(record.CCTII_ExpirationMonth))
                            fieldString += ",CCTII_ExpirationMonth"
                            valueString += ",@CCTII_ExpirationMonth"
                        End If

                        If record.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(record.CCTII_ExpirationYear))
                            fieldString += ",CCTII_ExpirationYear"
                            valueString += ",@CCTII_ExpirationYear"
                        End If

                        If record.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", record.CCTII_NameOnCard)
                            fieldString += ",CCTII_NameOnCard"
                            valueString += ",@CCTII_NameOnCard"
                        End If

                        If record.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", record.CCTII_CreditCardAddress)
                            fieldString += ",CCTII_CreditCardAddress"
                            valueString += ",@CCTII_CreditCardAddress"
                        End If

                        If record.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", record.CCTII_CreditCardPostalCode)
                            fieldString += ",CCTII_CreditCardPostalCode"
                            valueString += ",@CCTII_CreditCardPostalCode"
                        End If

                        If record.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", record.CCTII_CommercialCardCode)
                            fieldString += ",CCTII_CommercialCardCode"
                            valueString += ",@CCTII_CommercialCardCode"
                        End If

                        If record.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", record.CCTII_TransactionMode)
                            fieldString += ",CCTII_TransactionMode"
                            valueString += ",@CCTII_TransactionMode"
                        End If

                        If record.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", record.CCTII_CreditCardTxnType)
                            fieldString += ",CCTII_CreditCardTxnType"
                            valueString += ",@CCTII_CreditCardTxnType"
                        End If

                        ' Result-block fields follow the same conversions as in the UPDATE branch:
                        ' integers for the result code, grouping code and stamp, a date for the
                        ' authorization time, and text for the rest.
                        If record.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(record.CCTRI_ResultCode))
                            fieldString += ",CCTRI_ResultCode"
                            valueString += ",@CCTRI_ResultCode"
                        End If

                        If record.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", record.CCTRI_ResultMessage)
                            fieldString += ",CCTRI_ResultMessage"
                            valueString += ",@CCTRI_ResultMessage"
                        End If

                        If record.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", record.CCTRI_CreditCardTransID)
                            fieldString += ",CCTRI_CreditCardTransID"
                            valueString += ",@CCTRI_CreditCardTransID"
                        End If

                        If record.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", record.CCTRI_MerchantAccountNumber)
                            fieldString += ",CCTRI_MerchantAccountNumber"
                            valueString += ",@CCTRI_MerchantAccountNumber"
                        End If

                        If record.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", record.CCTRI_AuthorizationCode)
                            fieldString += ",CCTRI_AuthorizationCode"
                            valueString += ",@CCTRI_AuthorizationCode"
                        End If

                        If record.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", record.CCTRI_AVSStreet)
                            fieldString += ",CCTRI_AVSStreet"
                            valueString += ",@CCTRI_AVSStreet"
                        End If

                        If record.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", record.CCTRI_AVSZip)
                            fieldString += ",CCTRI_AVSZip"
                            valueString += ",@CCTRI_AVSZip"
                        End If

                        If record.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", record.CCTRI_CardSecurityCodeMatch)
                            fieldString += ",CCTRI_CardSecurityCodeMatch"
                            valueString += ",@CCTRI_CardSecurityCodeMatch"
                        End If

                        If record.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", record.CCTRI_ReconBatchID)
                            fieldString += ",CCTRI_ReconBatchID"
                            valueString += ",@CCTRI_ReconBatchID"
                        End If

                        If record.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(record.CCTRI_PaymentGroupingCode))
                            fieldString += ",CCTRI_PaymentGroupingCode"
                            valueString += ",@CCTRI_PaymentGroupingCode"
                        End If

                        If record.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", record.CCTRI_PaymentStatus)
                            fieldString += ",CCTRI_PaymentStatus"
                            valueString += ",@CCTRI_PaymentStatus"
                        End If

                        If record.CCTRI_TxnAuthorizationTime <> "" Then
                            ' The authorization time is parsed as a date, and an unreadable value
                            ' sends the whole INSERT to the Catch.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(record.CCTRI_TxnAuthorizationTime))
                            fieldString += ",CCTRI_TxnAuthorizationTime"
                            valueString += ",@CCTRI_TxnAuthorizationTime"
                        End If

                        If record.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(record.CCTRI_TxnAuthorizationStamp))
                            fieldString += ",CCTRI_TxnAuthorizationStamp"
                            valueString += ",@CCTRI_TxnAuthorizationStamp"
                        End If

                        If record.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", record.CCTRI_ClientTransID)
                            fieldString += ",CCTRI_ClientTransID"
                            valueString += ",@CCTRI_ClientTransID"
                        End If

                        If record.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency amount and the exchange rate are bound as
                            ' invariant-culture decimals, as in the UPDATE branch.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(record.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            fieldString += ",TotalAmountInHomeCurrency"
                            valueString += ",@TotalAmountInHomeCurrency"
                        End If

                        If record.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(record.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            fieldString += ",ExchangeRate"
                            valueString += ",@ExchangeRate"
                        End If

                        ' The currency reference writes its ListID and FullName separately.
                        If record.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", record.CurrencyRef_ListID)
                            fieldString += ",CurrencyRef_ListID"
                            valueString += ",@CurrencyRef_ListID"
                        End If
                        If record.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", record.CurrencyRef_FullName)
                            fieldString += ",CurrencyRef_FullName"
                            valueString += ",@CurrencyRef_FullName"
                        End If

                        If record.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", record.ExternalGUID)
                            fieldString += ",ExternalGUID"
                            valueString += ",@ExternalGUID"
                        End If


                        ' UserData is the last optional column. LSData, which the UPDATE always
                        ' writes, is not part of an INSERT.
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            fieldString += ",UserData"
                            valueString += ",@UserData"
                        End If

                        ' With only TxnID and TotalAmount present, the text becomes "INSERT INTO
                        ' arrefundcreditcard ( TxnID,TotalAmount ) VALUES ( @TxnID,@TotalAmount
                        ' )".
                        commandText += fieldString & " ) VALUES ( " & valueString & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = commandText
                    End With
                    ' gRowsAdded counts each record whose INSERT returned without an exception.
                    commandSQL.ExecuteNonQuery()
                    GlobalVariable.gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandSQL may hold the lookup command or the write command, depending on where
                ' the failure was raised, and Dispose is called on whichever it currently holds.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The log line carries the TxnID, the statement text built so far and the
                ' exception message. The text shows parameter names, not their values.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & record.TxnID & ". " & commandText & " " & ex.Message, gMyName, False)
                ' NewError records the failure under TableNameQB with the refund's TxnID, and the
                ' outer loop then continues with the next record.
                NewError(TableNameQB, "Populating Sql server", ex.Message, record.TxnID)
            End Try
        Next

        'Now Populate the child tables
        For Each record In _aRRefundCreditCardtList
            'AppliedToTxnRet
            If gSupportSubTablesPopulate = True Then
                ' This pass walks the whole list again, including refunds whose own row failed to
                ' write above. The Count test and the call below sit outside any Try, so a Nothing
                ' list or an exception from the call ends the whole method. A refund with no
                ' applied-to entries gets only the same delete in the Else branch, so any
                ' appliedtotxnret rows already stored for its TxnID are removed.
                If record.appliedToTxnRetList.Count > 0 Then
                    ' Cancellation is checked here only for refunds that have applied-to entries.
                    ' Exit Sub leaves the child rows of later refunds as they were stored.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' The delete runs before any insert, so the stored child rows for this TxnID
                    ' are replaced, not added to. If an insert below then fails, that entry is
                    ' absent until the next run.
                    DeleteChildRecordFromDB("appliedtotxnret", record.TxnID)
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                    ' x counts the entries sent so far and y is the size of the list. RecordEvent
                    ' therefore reports progress per child list, for example 2 of 5, restarting at
                    ' 1 for each refund instead of continuing gRecordSent.
                    Dim x_appliedToTxnRet As Long = 0
                    Dim y_appliedToTxnRet As Long = record.appliedToTxnRetList.Count
                    For Each appliedToTxnRet In record.appliedToTxnRetList
                        ' Each child row has its own Try, so one bad entry is logged and the rest
                        ' of the list is still inserted.
                        Try
                            x_appliedToTxnRet = x_appliedToTxnRet + 1
                            RaiseEvent RecordEvent(x_appliedToTxnRet, y_appliedToTxnRet)
                            fieldString = ""
                            valueString = ""
                            commandText = "INSERT INTO appliedtotxnret ( "
                            ' A new command is built per child row and the lists are reset just
                            ' above, so no column or parameter carries over from the previous
                            ' entry.
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' Same pattern as the parent INSERT: TxnID comes first without a
                                ' comma, and each later non-empty field adds a comma, its column
                                ' and its @ parameter.
                                If appliedToTxnRet.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", appliedToTxnRet.TxnID)
                                    fieldString += "TxnID"
                                    valueString += "@TxnID"
                                End If

                                If appliedToTxnRet.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", appliedToTxnRet.TxnType)
                                    fieldString += ",TxnType"
                                    valueString += ",@TxnType"
                                End If

                                ' The child's TxnDate uses the current-culture date conversion, so
                                ' an unreadable date drops only this entry.
                                If appliedToTxnRet.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(appliedToTxnRet.TxnDate))
                                    fieldString += ",TxnDate"
                                    valueString += ",@TxnDate"
                                End If

                                If appliedToTxnRet.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", appliedToTxnRet.RefNumber)
                                    fieldString += ",RefNumber"
                                    valueString += ",@RefNumber"
                                End If

                                ' Each amount field in this block is an invariant-culture decimal.
                                ' For example, "-25.00" binds as -25.00 regardless of the
                                ' machine's number format.
                                If appliedToTxnRet.BalanceRemaining <> "" Then
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(appliedToTxnRet.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    fieldString += ",BalanceRemaining"
                                    valueString += ",@BalanceRemaining"
                                End If

                                If appliedToTxnRet.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(appliedToTxnRet.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    fieldString += ",CreditRemaining"
                                    valueString += ",@CreditRemaining"
                                End If

                                If appliedToTxnRet.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(appliedToTxnRet.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    fieldString += ",CreditRemainingInHomeCurrency"
                                    valueString += ",@CreditRemainingInHomeCurrency"
                                End If

                                If appliedToTxnRet.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(appliedToTxnRet.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    fieldString += ",RefundAmountInHomeCurrency"
                                    valueString += ",@RefundAmountInHomeCurrency"
                                End If

                                If appliedToTxnRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(appliedToTxnRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    fieldString += ",Amount"
                                    valueString += ",@Amount"
                                End If

                                If appliedToTxnRet.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(appliedToTxnRet.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    fieldString += ",DiscountAmount"
                                    valueString += ",@DiscountAmount"
                                End If

                                ' The discount account and discount class references write their
                                ' ListID and FullName halves independently.
                                If appliedToTxnRet.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", appliedToTxnRet.DiscountAccountRef_ListID)
                                    fieldString += ",DiscountAccountRef_ListID"
                                    valueString += ",@DiscountAccountRef_ListID"
                                End If
                                If appliedToTxnRet.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", appliedToTxnRet.DiscountAccountRef_FullName)
                                    fieldString += ",DiscountAccountRef_FullName"
                                    valueString += ",@DiscountAccountRef_FullName"
                                End If

                                If appliedToTxnRet.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", appliedToTxnRet.DiscountClassRef_ListID)
                                    fieldString += ",DiscountClassRef_ListID"
                                    valueString += ",@DiscountClassRef_ListID"
                                End If
                                If appliedToTxnRet.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", appliedToTxnRet.DiscountClassRef_FullName)
                                    fieldString += ",DiscountClassRef_FullName"
                                    valueString += ",@DiscountClassRef_FullName"
                                End If

                                ' PARENT_IDKEY is inserted only when non-empty, like the other
                                ' text fields.
                                If appliedToTxnRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", appliedToTxnRet.PARENT_IDKEY)
                                    fieldString += ",PARENT_IDKEY"
                                    valueString += ",@PARENT_IDKEY"
                                End If

                                ' SeqNum is passed through CStr for the empty test and through
                                ' Integer.Parse for binding, so it can be held either as text or
                                ' as a number. A value of 3 binds as integer 3, and a non-numeric
                                ' string throws into the Catch.
                                If CStr(appliedToTxnRet.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(appliedToTxnRet.SeqNum))
                                    fieldString += ",SeqNum"
                                    valueString += ",@SeqNum"
                                End If

                                ' With TxnID, Amount and SeqNum present, this yields "INSERT INTO
                                ' appliedtotxnret ( TxnID,Amount,SeqNum ) VALUES (
                                ' @TxnID,@Amount,@SeqNum )".
                                commandText += fieldString & " ) VALUES ( " & valueString & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = commandText
                            End With
                            ' Child inserts do not change gRowsAdded, which counts parent rows
                            ' only.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            ' The log uses the child's own TxnID, not the refund's, and includes
                            ' the statement text built so far.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & appliedToTxnRet.TxnID & ". " & commandText & " " & ex.Message, gMyName, False)
                            ' The fixed table name "AppliedToTxnRet" lets child failures be told
                            ' apart from parent failures, which are recorded under TableNameQB.
                            NewError("AppliedToTxnRet", "Populating Sql server", ex.Message, appliedToTxnRet.TxnID)
                        End Try
                    Next
                Else
                    DeleteChildRecordFromDB("appliedtotxnret", record.TxnID)
                End If
            End If

        Next
    End Sub

End Class
