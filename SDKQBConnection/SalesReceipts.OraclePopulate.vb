Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations
Partial Public Class SalesReceipts
    ''' <summary>
    ''' Writes each receipt in the list to the salesreceipt table. A receipt is updated when a row
    ''' with its TxnID is found and inserted otherwise. When gSupportSubTablesPopulate is set, two
    ''' more passes replace the line rows and the group rows of every receipt that has any, and
    ''' delete them for a receipt that has none. Each receipt runs in its own Try, so one failure
    ''' is logged and the loop moves on. Only gCancel stops the method early.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _salesReceiptList As List(Of SalesReceipt))
        ' Holds the text of the existence probe only. It is rebuilt with the same text for each
        ' receipt that runs the probe, and unlike oraInsertCmd it never appears in the error log.
        Dim oraSelectCmd As String = ""
        ' Shared by every statement built below. Its current text is what the Catch blocks write
        ' to the log, so it is reset before each statement is assembled.
        Dim oraInsertCmd As String = ""
        ' The column list and the placeholder list grow side by side. The n-th column in
        ' oraInsertField must pair with the n-th placeholder in oraInsertParam.
        Dim oraInsertField As String = ""
        ' Holds the placeholders in the same order as the parameters are added, which is the order
        ' positional binding uses.
        Dim oraInsertParam As String = ""
        ' Declared as Object because ExecuteScalar returns Object, and the comparison with 0
        ' further down relies on late binding. It starts at 0, so if the existence check is
        ' skipped before any count has been read, the receipt takes the insert path.
        Dim recPresent As Object = 0

        ' Receipts are processed in list order, each written by its own ExecuteNonQuery. Rows
        ' written before a cancel or a failure remain in the table.
        For Each receipt In _salesReceiptList
            ' The Try covers the whole body for one receipt, including the cancel check and the
            ' two RaiseEvent calls. An exception thrown by a StatusEvent or RecordEvent handler is
            ' therefore logged against this receipt, and the loop goes on to the next one.
            Try
                ' Checked once per receipt, before any SQL for it runs. A cancel therefore never
                ' stops a receipt midway. Exit Sub also skips both child-table passes.
                If gCancel Then
                    ' The caller learns of the stop only through this event; the Sub returns
                    ' nothing.
                    RaiseEvent CancelEvent()
                    ' Exit Sub inside the Try returns at once, and there is no Finally. Each
                    ' command this method created for earlier receipts was already disposed on its
                    ' success or failure path, so nothing is left open by leaving here.
                    Exit Sub
                End If

                ' Counts receipts attempted, including ones that later fail, so progress keeps
                ' moving on errors. The counter is global and is not reset here, so it continues
                ' from whatever value it already held.
                gRecordSent = gRecordSent + 1
                ' Cleared before the existence check. If the check itself throws, the log then
                ' shows no statement rather than the previous receipt's SQL.
                oraInsertCmd = ""

                ' Status and progress are raised before the database work, so the display shows
                ' the receipt being sent, not one already finished. Example: with gtotalRecord at
                ' 200, the fifth receipt reports 5 of 200.
                RaiseEvent StatusEvent("Sending to database: SalesReceipt")
                ' gtotalRecord is only read here and is never set in this method. The total shown
                ' is whatever the caller stored before the call. Handlers run synchronously on
                ' this thread, so the database work for this receipt starts only after every
                ' handler has returned.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Sometimes Intuit has multiple records with same TxnID and different IDKEY
                'This would not insert into DB because of index

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' This check runs only when user data fields are supported or gAppendData is
                    ' empty. Counting by TxnID alone sends a repeated TxnID to the update path
                    ' instead of to an insert the index would reject.
                    oraSelectCmd = "SELECT COUNT(*) FROM salesreceipt WHERE TxnID = :TxnID"
                    ' The probe also runs when mRefreshing is set. It is assigned to the shared
                    ' commandOracle field so the Catch below can dispose it if ExecuteScalar
                    ' throws. The connection is used as it stands, because nothing in this method
                    ' opens it, so the caller must open it first.
                    commandOracle = New OracleCommand(oraSelectCmd, oConnOracle)
                    ' Oracle treats an empty string as NULL, and TxnID = NULL matches no row. A
                    ' receipt with an empty TxnID therefore counts 0 here and goes to the insert
                    ' path.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", receipt.TxnID))
                    ' ExecuteScalar returns COUNT(*) as a boxed numeric value. A count over no
                    ' matching rows is 0, not Nothing.
                    recPresent = commandOracle.ExecuteScalar()
                    ' The probe command is disposed right after the count is read. The update or
                    ' insert branch then puts a new command in the same field.
                    commandOracle.Dispose()
                End If

                ' Any count above zero, including several rows sharing this TxnID, takes the
                ' update path. The UPDATE matches every row with this TxnID, so all of them
                ' receive the same values.
                If recPresent > 0 Then
                    ' Only non-empty fields are added to the SET list, so an empty value in the
                    ' receipt keeps the stored column as it is rather than clearing it. The list
                    ' starts with TimeCreated, the one column appended without a leading comma;
                    ' every later column begins with one.
                    oraInsertCmd = "UPDATE salesreceipt Set "

                    ' ODP.NET binds parameters by position unless BindByName is set, and this
                    ' command does not set it. Each line below therefore adds its parameter and
                    ' appends its placeholder in the same statement, so both stay in the same
                    ' order. Moving one without the other shifts values into the wrong columns.
                    commandOracle = New OracleCommand()
                    ' Everything inside this With block only appends to the SQL text and to the
                    ' parameter collection. Nothing reaches the database until ExecuteNonQuery
                    ' after End With.
                    With commandOracle
                        ' The command was created on the line before, so the collection is already
                        ' empty. After this call, the first parameter added below takes position 1
                        ' for positional binding.
                        .Parameters.Clear()

                        ' Example: with only TimeCreated, Memo and TxnID filled, the text becomes
                        ' UPDATE salesreceipt Set
                        ' TimeCreated=:TimeCreated,Memo=:Memo,LSData=:LSData WHERE TxnID=:TxnID.
                        ' The parameters are bound in that same order: TimeCreated, Memo, LSData,
                        ' TxnID. Date text is converted with Convert.ToDateTime under the current
                        ' culture. Text it cannot parse throws here, so the Catch skips the
                        ' receipt before anything is sent.
                        If receipt.TimeCreated <> "" Then .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(receipt.TimeCreated))) : oraInsertCmd &= "TimeCreated=:TimeCreated"
                        ' From this field on, every fragment starts with a comma. If TimeCreated
                        ' was empty, the text so far reads "UPDATE salesreceipt Set
                        ' ,TimeModified=:TimeModified". The Replace placed after the LSData line
                        ' removes that stray comma.
                        If receipt.TimeModified <> "" Then .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(receipt.TimeModified))) : oraInsertCmd &= ",TimeModified=:TimeModified"
                        ' EditSequence is bound as a string. Any conversion to the column type is
                        ' left to Oracle at execute time, so no .NET parse can fail on it here.
                        If receipt.EditSequence <> "" Then .Parameters.Add(New OracleParameter("EditSequence", receipt.EditSequence)) : oraInsertCmd &= ",EditSequence=:EditSequence"
                        ' TxnNumber stays text rather than going through Convert.ToDecimal like
                        ' the money fields, so a non-numeric value cannot throw on the client.
                        If receipt.TxnNumber <> "" Then .Parameters.Add(New OracleParameter("TxnNumber", receipt.TxnNumber)) : oraInsertCmd &= ",TxnNumber=:TxnNumber"
                        ' Reference fields come in ListID and FullName pairs, and each half is
                        ' checked on its own. A receipt that carries only a FullName updates that
                        ' one column and leaves the stored ListID as it was.
                        If receipt.CustomerRef_ListID <> "" Then .Parameters.Add(New OracleParameter("CustomerRef_ListID", receipt.CustomerRef_ListID)) : oraInsertCmd &= ",CustomerRef_ListID=:CustomerRef_ListID"
                        If receipt.CustomerRef_FullName <> "" Then .Parameters.Add(New OracleParameter("CustomerRef_FullName", receipt.CustomerRef_FullName)) : oraInsertCmd &= ",CustomerRef_FullName=:CustomerRef_FullName"
                        ' The class pair follows the same independent check. An empty
                        ' ClassRef_ListID does not clear a class ListID written by an earlier run.
                        If receipt.ClassRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ClassRef_ListID", receipt.ClassRef_ListID)) : oraInsertCmd &= ",ClassRef_ListID=:ClassRef_ListID"
                        If receipt.ClassRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ClassRef_FullName", receipt.ClassRef_FullName)) : oraInsertCmd &= ",ClassRef_FullName=:ClassRef_FullName"
                        ' The template pair is handled like the other reference pairs, with one
                        ' placeholder per column and no conversion.
                        If receipt.TemplateRef_ListID <> "" Then .Parameters.Add(New OracleParameter("TemplateRef_ListID", receipt.TemplateRef_ListID)) : oraInsertCmd &= ",TemplateRef_ListID=:TemplateRef_ListID"
                        If receipt.TemplateRef_FullName <> "" Then .Parameters.Add(New OracleParameter("TemplateRef_FullName", receipt.TemplateRef_FullName)) : oraInsertCmd &= ",TemplateRef_FullName=:TemplateRef_FullName"
                        ' TxnDate, DueDate, ShipDate and the authorization time are bound as
                        ' DateTime values, not text. The column receives a date without Oracle
                        ' parsing a string format.
                        If receipt.TxnDate <> "" Then .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(receipt.TxnDate))) : oraInsertCmd &= ",TxnDate=:TxnDate"
                        ' RefNumber is bound as the text given. When it is empty, the stored
                        ' reference number is kept, not cleared.
                        If receipt.RefNumber <> "" Then .Parameters.Add(New OracleParameter("RefNumber", receipt.RefNumber)) : oraInsertCmd &= ",RefNumber=:RefNumber"
                        If receipt.BillAddress_Addr1 <> "" Then .Parameters.Add(New OracleParameter(",BillAddress_Addr1", receipt.BillAddress_Addr1)) : oraInsertCmd &= ",BillAddress_Addr1=:BillAddress_Addr1"
                        ' Each of the five bill address lines, and each of city, state, postal
                        ' code, country and note, is optional on its own. A receipt that carries
                        ' only Addr2 and City updates those two columns and keeps the rest.
                        If receipt.BillAddress_Addr2 <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Addr2", receipt.BillAddress_Addr2)) : oraInsertCmd &= ",BillAddress_Addr2=:BillAddress_Addr2"
                        If receipt.BillAddress_Addr3 <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Addr3", receipt.BillAddress_Addr3)) : oraInsertCmd &= ",BillAddress_Addr3=:BillAddress_Addr3"
                        If receipt.BillAddress_Addr4 <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Addr4", receipt.BillAddress_Addr4)) : oraInsertCmd &= ",BillAddress_Addr4=:BillAddress_Addr4"
                        If receipt.BillAddress_Addr5 <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Addr5", receipt.BillAddress_Addr5)) : oraInsertCmd &= ",BillAddress_Addr5=:BillAddress_Addr5"
                        ' City, state and postal code are plain text with no format checks on the
                        ' client. A postal code such as "01234" is sent with its leading zero.
                        If receipt.BillAddress_City <> "" Then .Parameters.Add(New OracleParameter("BillAddress_City", receipt.BillAddress_City)) : oraInsertCmd &= ",BillAddress_City=:BillAddress_City"
                        If receipt.BillAddress_State <> "" Then .Parameters.Add(New OracleParameter("BillAddress_State", receipt.BillAddress_State)) : oraInsertCmd &= ",BillAddress_State=:BillAddress_State"
                        If receipt.BillAddress_PostalCode <> "" Then .Parameters.Add(New OracleParameter("BillAddress_PostalCode", receipt.BillAddress_PostalCode)) : oraInsertCmd &= ",BillAddress_PostalCode=:BillAddress_PostalCode"
                        If receipt.BillAddress_Country <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Country", receipt.BillAddress_Country)) : oraInsertCmd &= ",BillAddress_Country=:BillAddress_Country"
                        If receipt.BillAddress_Note <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Note", receipt.BillAddress_Note)) : oraInsertCmd &= ",BillAddress_Note=:BillAddress_Note"
                        ' The ship address block mirrors the bill address block field for field.
                        ' Each placeholder is named after its own column, so the two blocks never
                        ' share a parameter name.
                        If receipt.ShipAddress_Addr1 <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Addr1", receipt.ShipAddress_Addr1)) : oraInsertCmd &= ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        If receipt.ShipAddress_Addr2 <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Addr2", receipt.ShipAddress_Addr2)) : oraInsertCmd &= ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        If receipt.ShipAddress_Addr3 <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Addr3", receipt.ShipAddress_Addr3)) : oraInsertCmd &= ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        If receipt.ShipAddress_Addr4 <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Addr4", receipt.ShipAddress_Addr4)) : oraInsertCmd &= ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        If receipt.ShipAddress_Addr5 <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Addr5", receipt.ShipAddress_Addr5)) : oraInsertCmd &= ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        If receipt.ShipAddress_City <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_City", receipt.ShipAddress_City)) : oraInsertCmd &= ",ShipAddress_City=:ShipAddress_City"
                        If receipt.ShipAddress_State <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_State", receipt.ShipAddress_State)) : oraInsertCmd &= ",ShipAddress_State=:ShipAddress_State"
                        If receipt.ShipAddress_PostalCode <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", receipt.ShipAddress_PostalCode)) : oraInsertCmd &= ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        If receipt.ShipAddress_Country <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Country", receipt.ShipAddress_Country)) : oraInsertCmd &= ",ShipAddress_Country=:ShipAddress_Country"
                        If receipt.ShipAddress_Note <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Note", receipt.ShipAddress_Note)) : oraInsertCmd &= ",ShipAddress_Note=:ShipAddress_Note"

                        ' Flag fields such as IsPending and IsToBePrinted are passed as the text
                        ' they arrive in, with no conversion.
                        If receipt.IsPending <> "" Then .Parameters.Add(New OracleParameter("IsPending", receipt.IsPending)) : oraInsertCmd &= ",IsPending=:IsPending"
                        ' CheckNumber is text. An empty value leaves any stored check number
                        ' untouched, so this path cannot blank it out.
                        If receipt.CheckNumber <> "" Then .Parameters.Add(New OracleParameter("CheckNumber", receipt.CheckNumber)) : oraInsertCmd &= ",CheckNumber=:CheckNumber"
                        ' The payment method pair is written like the other reference pairs, each
                        ' half only when non-empty.
                        If receipt.PaymentMethodRef_ListID <> "" Then .Parameters.Add(New OracleParameter("PaymentMethodRef_ListID", receipt.PaymentMethodRef_ListID)) : oraInsertCmd &= ",PaymentMethodRef_ListID=:PaymentMethodRef_ListID"
                        If receipt.PaymentMethodRef_FullName <> "" Then .Parameters.Add(New OracleParameter("PaymentMethodRef_FullName", receipt.PaymentMethodRef_FullName)) : oraInsertCmd &= ",PaymentMethodRef_FullName=:PaymentMethodRef_FullName"

                        ' DueDate goes through Convert.ToDateTime under the current culture, like
                        ' TxnDate. The same text can therefore parse to different dates, or fail,
                        ' on machines with different regional settings.
                        If receipt.DueDate <> "" Then .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(receipt.DueDate))) : oraInsertCmd &= ",DueDate=:DueDate"
                        ' The sales rep pair is bound as text, each half independently.
                        If receipt.SalesRepRef_ListID <> "" Then .Parameters.Add(New OracleParameter("SalesRepRef_ListID", receipt.SalesRepRef_ListID)) : oraInsertCmd &= ",SalesRepRef_ListID=:SalesRepRef_ListID"
                        If receipt.SalesRepRef_FullName <> "" Then .Parameters.Add(New OracleParameter("SalesRepRef_FullName", receipt.SalesRepRef_FullName)) : oraInsertCmd &= ",SalesRepRef_FullName=:SalesRepRef_FullName"
                        ' ShipDate uses the same culture-dependent parse. A failure here abandons
                        ' the whole update for this receipt, including the fragments already
                        ' appended, because the exception reaches the Catch before
                        ' ExecuteNonQuery.
                        If receipt.ShipDate <> "" Then .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(receipt.ShipDate))) : oraInsertCmd &= ",ShipDate=:ShipDate"
                        ' The ship method pair follows the reference-pair rule.
                        If receipt.ShipMethodRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", receipt.ShipMethodRef_ListID)) : oraInsertCmd &= ",ShipMethodRef_ListID=:ShipMethodRef_ListID"
                        If receipt.ShipMethodRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", receipt.ShipMethodRef_FullName)) : oraInsertCmd &= ",ShipMethodRef_FullName=:ShipMethodRef_FullName"

                        ' FOB is free text bound without conversion.
                        If receipt.FOB <> "" Then .Parameters.Add(New OracleParameter("FOB", receipt.FOB)) : oraInsertCmd &= ",FOB=:FOB"
                        ' Amounts, rates and percentages go through Convert.ToDecimal using the
                        ' invariant culture, so the exact decimal value is kept rather than a
                        ' floating-point one. A value that does not parse throws here, before the
                        ' statement runs.
                        If receipt.Subtotal <> "" Then .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(receipt.Subtotal, Globalization.CultureInfo.InvariantCulture))) : oraInsertCmd &= ",Subtotal=:Subtotal"
                        ' The item sales tax reference pair is text, and each half is written only
                        ' when present.
                        If receipt.ItemSalesTaxRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", receipt.ItemSalesTaxRef_ListID)) : oraInsertCmd &= ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                        If receipt.ItemSalesTaxRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", receipt.ItemSalesTaxRef_FullName)) : oraInsertCmd &= ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                        ' For example, "7.25" under the invariant culture becomes 7.25. A
                        ' comma-decimal value such as "7,25" is read with the comma as a thousands
                        ' separator and becomes 725, because the invariant culture uses "," for
                        ' grouping.
                        If receipt.SalesTaxPercentage <> "" Then .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(receipt.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))) : oraInsertCmd &= ",SalesTaxPercentage=:SalesTaxPercentage"
                        ' SalesTaxTotal uses the same invariant decimal parse. A negative value
                        ' such as "-3.10" is accepted, because a leading sign is allowed.
                        If receipt.SalesTaxTotal <> "" Then .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(receipt.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))) : oraInsertCmd &= ",SalesTaxTotal=:SalesTaxTotal"
                        ' TotalAmount "1,234.50" parses to 1234.50, since the invariant culture
                        ' accepts "," as a group separator. Text with a currency symbol does not
                        ' parse and sends the receipt to the Catch.
                        If receipt.TotalAmount <> "" Then .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(receipt.TotalAmount, Globalization.CultureInfo.InvariantCulture))) : oraInsertCmd &= ",TotalAmount=:TotalAmount"
                        ' The currency reference pair is text. Only the amounts and the rate near
                        ' it are converted to Decimal.
                        If receipt.CurrencyRef_ListID <> "" Then .Parameters.Add(New OracleParameter("CurrencyRef_ListID", receipt.CurrencyRef_ListID)) : oraInsertCmd &= ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        If receipt.CurrencyRef_FullName <> "" Then .Parameters.Add(New OracleParameter("CurrencyRef_FullName", receipt.CurrencyRef_FullName)) : oraInsertCmd &= ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        ' ExchangeRate keeps all the digits it arrives with, because Decimal
                        ' carries up to 28 significant digits. A value like "1.2345678" reaches
                        ' Oracle exactly.
                        If receipt.ExchangeRate <> "" Then .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(receipt.ExchangeRate, Globalization.CultureInfo.InvariantCulture))) : oraInsertCmd &= ",ExchangeRate=:ExchangeRate"
                        ' The home-currency total is parsed exactly like TotalAmount and is
                        ' written only when present.
                        If receipt.TotalAmountInHomeCurrency <> "" Then .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(receipt.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))) : oraInsertCmd &= ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        ' Memo is bound as text. Because empty fields are skipped, a stored memo
                        ' cannot be cleared through this update by sending an empty one.
                        If receipt.Memo <> "" Then .Parameters.Add(New OracleParameter("Memo", receipt.Memo)) : oraInsertCmd &= ",Memo=:Memo"
                        ' The customer message pair is handled as a reference pair.
                        If receipt.CustomerMsgRef_ListID <> "" Then .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", receipt.CustomerMsgRef_ListID)) : oraInsertCmd &= ",CustomerMsgRef_ListID=:CustomerMsgRef_ListID"
                        If receipt.CustomerMsgRef_FullName <> "" Then .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", receipt.CustomerMsgRef_FullName)) : oraInsertCmd &= ",CustomerMsgRef_FullName=:CustomerMsgRef_FullName"
                        ' Flags stay strings. The exact text held by the receipt is what Oracle
                        ' receives, and the column type decides how it is stored.
                        If receipt.IsToBePrinted <> "" Then .Parameters.Add(New OracleParameter("IsToBePrinted", receipt.IsToBePrinted)) : oraInsertCmd &= ",IsToBePrinted=:IsToBePrinted"
                        ' IsToBeEmailed follows the same text rule as IsToBePrinted.
                        If receipt.IsToBeEmailed <> "" Then .Parameters.Add(New OracleParameter("IsToBeEmailed", receipt.IsToBeEmailed)) : oraInsertCmd &= ",IsToBeEmailed=:IsToBeEmailed"
                        ' IsTaxIncluded is sent as text with no conversion, and is skipped when
                        ' empty.
                        If receipt.IsTaxIncluded <> "" Then .Parameters.Add(New OracleParameter("IsTaxIncluded", receipt.IsTaxIncluded)) : oraInsertCmd &= ",IsTaxIncluded=:IsTaxIncluded"
                        ' The customer sales tax code pair is written independently, one column
                        ' per non-empty half.
                        If receipt.CustSalesTaxCodeRef_ListID <> "" Then .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", receipt.CustSalesTaxCodeRef_ListID)) : oraInsertCmd &= ",CustSalesTaxCodeRef_ListID=:CustSalesTaxCodeRef_ListID"
                        If receipt.CustSalesTaxCodeRef_FullName <> "" Then .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", receipt.CustSalesTaxCodeRef_FullName)) : oraInsertCmd &= ",CustSalesTaxCodeRef_FullName=:CustSalesTaxCodeRef_FullName"
                        ' The deposit account pair is the last reference pair before the card
                        ' blocks.
                        If receipt.DepositToAccountRef_ListID <> "" Then .Parameters.Add(New OracleParameter("DepositToAccountRef_ListID", receipt.DepositToAccountRef_ListID)) : oraInsertCmd &= ",DepositToAccountRef_ListID=:DepositToAccountRef_ListID"
                        If receipt.DepositToAccountRef_FullName <> "" Then .Parameters.Add(New OracleParameter("DepositToAccountRef_FullName", receipt.DepositToAccountRef_FullName)) : oraInsertCmd &= ",DepositToAccountRef_FullName=:DepositToAccountRef_FullName"

                        ' All nine CCTII_ fields are bound as text with no conversion, including
                        ' the expiration month and year. Each one is skipped when empty, so a
                        ' partial set updates only the columns it carries.
                        If receipt.CCTII_CreditCardNumber <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardNumber", receipt.CCTII_CreditCardNumber)) : oraInsertCmd &= ",CCTII_CreditCardNumber=:CCTII_CreditCardNumber"
                        ' The month and year stay strings, so a value like "07" leaves the client
                        ' with its leading zero. The column type decides what is finally stored.
                        If receipt.CCTII_ExpirationMonth <> "" Then .Parameters.Add(New OracleParameter("CCTII_ExpirationMonth", receipt.CCTII_ExpirationMonth)) : oraInsertCmd &= ",CCTII_ExpirationMonth=:CCTII_ExpirationMonth"
                        If receipt.CCTII_ExpirationYear <> "" Then .Parameters.Add(New OracleParameter("CCTII_ExpirationYear", receipt.CCTII_ExpirationYear)) : oraInsertCmd &= ",CCTII_ExpirationYear=:CCTII_ExpirationYear"
                        If receipt.CCTII_NameOnCard <> "" Then .Parameters.Add(New OracleParameter("CCTII_NameOnCard", receipt.CCTII_NameOnCard)) : oraInsertCmd &= ",CCTII_NameOnCard=:CCTII_NameOnCard"
                        If receipt.CCTII_CreditCardAddress <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardAddress", receipt.CCTII_CreditCardAddress)) : oraInsertCmd &= ",CCTII_CreditCardAddress=:CCTII_CreditCardAddress"
                        ' The card postal code is text like the address postal codes, with no
                        ' format check here.
                        If receipt.CCTII_CreditCardPostalCode <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardPostalCode", receipt.CCTII_CreditCardPostalCode)) : oraInsertCmd &= ",CCTII_CreditCardPostalCode=:CCTII_CreditCardPostalCode"
                        If receipt.CCTII_CommercialCardCode <> "" Then .Parameters.Add(New OracleParameter("CCTII_CommercialCardCode", receipt.CCTII_CommercialCardCode)) : oraInsertCmd &= ",CCTII_CommercialCardCode=:CCTII_CommercialCardCode"
                        If receipt.CCTII_TransactionMode <> "" Then .Parameters.Add(New OracleParameter("CCTII_TransactionMode", receipt.CCTII_TransactionMode)) : oraInsertCmd &= ",CCTII_TransactionMode=:CCTII_TransactionMode"
                        If receipt.CCTII_CreditCardTxnType <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardTxnType", receipt.CCTII_CreditCardTxnType)) : oraInsertCmd &= ",CCTII_CreditCardTxnType=:CCTII_CreditCardTxnType"

                        ' Of the fourteen CCTRI_ fields, only CCTRI_TxnAuthorizationTime is
                        ' converted, to DateTime. The other thirteen go as text.
                        If receipt.CCTRI_ResultCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ResultCode", receipt.CCTRI_ResultCode)) : oraInsertCmd &= ",CCTRI_ResultCode=:CCTRI_ResultCode"
                        If receipt.CCTRI_ResultMessage <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ResultMessage", receipt.CCTRI_ResultMessage)) : oraInsertCmd &= ",CCTRI_ResultMessage=:CCTRI_ResultMessage"
                        If receipt.CCTRI_CreditCardTransID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_CreditCardTransID", receipt.CCTRI_CreditCardTransID)) : oraInsertCmd &= ",CCTRI_CreditCardTransID=:CCTRI_CreditCardTransID"
                        If receipt.CCTRI_MerchantAccountNumber <> "" Then .Parameters.Add(New OracleParameter("CCTRI_MerchantAccountNumber", receipt.CCTRI_MerchantAccountNumber)) : oraInsertCmd &= ",CCTRI_MerchantAccountNumber=:CCTRI_MerchantAccountNumber"
                        ' The authorization code is copied as text, and an empty one keeps the
                        ' stored value.
                        If receipt.CCTRI_AuthorizationCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AuthorizationCode", receipt.CCTRI_AuthorizationCode)) : oraInsertCmd &= ",CCTRI_AuthorizationCode=:CCTRI_AuthorizationCode"
                        If receipt.CCTRI_AVSStreet <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AVSStreet", receipt.CCTRI_AVSStreet)) : oraInsertCmd &= ",CCTRI_AVSStreet=:CCTRI_AVSStreet"
                        If receipt.CCTRI_AVSZip <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AVSZip", receipt.CCTRI_AVSZip)) : oraInsertCmd &= ",CCTRI_AVSZip=:CCTRI_AVSZip"
                        If receipt.CCTRI_CardSecurityCodeMatch <> "" Then .Parameters.Add(New OracleParameter("CCTRI_CardSecurityCodeMatch", receipt.CCTRI_CardSecurityCodeMatch)) : oraInsertCmd &= ",CCTRI_CardSecurityCodeMatch=:CCTRI_CardSecurityCodeMatch"
                        ' ReconBatchID is text. It is not parsed as a number even if it looks like
                        ' one.
                        If receipt.CCTRI_ReconBatchID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ReconBatchID", receipt.CCTRI_ReconBatchID)) : oraInsertCmd &= ",CCTRI_ReconBatchID=:CCTRI_ReconBatchID"
                        If receipt.CCTRI_PaymentGroupingCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_PaymentGroupingCode", receipt.CCTRI_PaymentGroupingCode)) : oraInsertCmd &= ",CCTRI_PaymentGroupingCode=:CCTRI_PaymentGroupingCode"
                        If receipt.CCTRI_PaymentStatus <> "" Then .Parameters.Add(New OracleParameter("CCTRI_PaymentStatus", receipt.CCTRI_PaymentStatus)) : oraInsertCmd &= ",CCTRI_PaymentStatus=:CCTRI_PaymentStatus"
                        ' This is the only CCTRI_ value parsed on the client. Text that
                        ' Convert.ToDateTime cannot read under the current culture throws before
                        ' ExecuteNonQuery, and the receipt is skipped.
                        If receipt.CCTRI_TxnAuthorizationTime <> "" Then .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(receipt.CCTRI_TxnAuthorizationTime))) : oraInsertCmd &= ",CCTRI_TxnAuthorizationTime=:CCTRI_TxnAuthorizationTime"
                        ' The stamp stays text, unlike the authorization time just above it.
                        If receipt.CCTRI_TxnAuthorizationStamp <> "" Then .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationStamp", receipt.CCTRI_TxnAuthorizationStamp)) : oraInsertCmd &= ",CCTRI_TxnAuthorizationStamp=:CCTRI_TxnAuthorizationStamp"
                        ' ClientTransID is the last card field. After it the SET list moves on to
                        ' Other and ExternalGUID.
                        If receipt.CCTRI_ClientTransID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ClientTransID", receipt.CCTRI_ClientTransID)) : oraInsertCmd &= ",CCTRI_ClientTransID=:CCTRI_ClientTransID"
                        ' Other and ExternalGUID are written here and also by the insert branch
                        ' below.
                        If receipt.Other <> "" Then .Parameters.Add(New OracleParameter("Other", receipt.Other)) : oraInsertCmd &= ",Other=:Other"
                        ' ExternalGUID is sent as the string given and not parsed as a Guid, so no
                        ' format check happens on the client.
                        If receipt.ExternalGUID <> "" Then .Parameters.Add(New OracleParameter("ExternalGUID", receipt.ExternalGUID)) : oraInsertCmd &= ",ExternalGUID=:ExternalGUID"

                        ' Custom fields 1 to 15 follow the skip-when-empty rule. On update, an
                        ' empty custom field keeps the stored value.
                        If receipt.CustomField1 <> "" Then .Parameters.Add(New OracleParameter("CustomField1", receipt.CustomField1)) : oraInsertCmd &= ",CustomField1=:CustomField1"
                        ' Each custom field is independent. Filling only CustomField2 adds just
                        ' ",CustomField2=:CustomField2" and one parameter at the next position.
                        If receipt.CustomField2 <> "" Then .Parameters.Add(New OracleParameter("CustomField2", receipt.CustomField2)) : oraInsertCmd &= ",CustomField2=:CustomField2"
                        If receipt.CustomField3 <> "" Then .Parameters.Add(New OracleParameter("CustomField3", receipt.CustomField3)) : oraInsertCmd &= ",CustomField3=:CustomField3"
                        If receipt.CustomField4 <> "" Then .Parameters.Add(New OracleParameter("CustomField4", receipt.CustomField4)) : oraInsertCmd &= ",CustomField4=:CustomField4"
                        If receipt.CustomField5 <> "" Then .Parameters.Add(New OracleParameter("CustomField5", receipt.CustomField5)) : oraInsertCmd &= ",CustomField5=:CustomField5"
                        If receipt.CustomField6 <> "" Then .Parameters.Add(New OracleParameter("CustomField6", receipt.CustomField6)) : oraInsertCmd &= ",CustomField6=:CustomField6"
                        If receipt.CustomField7 <> "" Then .Parameters.Add(New OracleParameter("CustomField7", receipt.CustomField7)) : oraInsertCmd &= ",CustomField7=:CustomField7"
                        If receipt.CustomField8 <> "" Then .Parameters.Add(New OracleParameter("CustomField8", receipt.CustomField8)) : oraInsertCmd &= ",CustomField8=:CustomField8"
                        ' Custom fields are appended in numeric order. Reordering these lines is
                        ' harmless only if each Add stays on the same line as its own text
                        ' fragment.
                        If receipt.CustomField9 <> "" Then .Parameters.Add(New OracleParameter("CustomField9", receipt.CustomField9)) : oraInsertCmd &= ",CustomField9=:CustomField9"
                        If receipt.CustomField10 <> "" Then .Parameters.Add(New OracleParameter("CustomField10", receipt.CustomField10)) : oraInsertCmd &= ",CustomField10=:CustomField10"
                        If receipt.CustomField11 <> "" Then .Parameters.Add(New OracleParameter("CustomField11", receipt.CustomField11)) : oraInsertCmd &= ",CustomField11=:CustomField11"
                        If receipt.CustomField12 <> "" Then .Parameters.Add(New OracleParameter("CustomField12", receipt.CustomField12)) : oraInsertCmd &= ",CustomField12=:CustomField12"
                        If receipt.CustomField13 <> "" Then .Parameters.Add(New OracleParameter("CustomField13", receipt.CustomField13)) : oraInsertCmd &= ",CustomField13=:CustomField13"
                        If receipt.CustomField14 <> "" Then .Parameters.Add(New OracleParameter("CustomField14", receipt.CustomField14)) : oraInsertCmd &= ",CustomField14=:CustomField14"
                        ' CustomField15 is the last optional column in the SET list. Only UserData
                        ' and the fixed LSData column follow it.
                        If receipt.CustomField15 <> "" Then .Parameters.Add(New OracleParameter("CustomField15", receipt.CustomField15)) : oraInsertCmd &= ",CustomField15=:CustomField15"
                        ' UserData also follows the skip-when-empty rule. The LSData column added
                        ' after it is the only one written on every update, whatever the receipt
                        ' holds.
                        If receipt.UserData <> "" Then .Parameters.Add(New OracleParameter("UserData", receipt.UserData)) : oraInsertCmd &= ",UserData=:UserData"
                        'No need to use LSData in Oracle
                        .Parameters.Add(New OracleParameter("LSData", "")) : oraInsertCmd &= ",LSData=:LSData"
                        ' Needed when TimeCreated was empty, because the SET list then begins with
                        ' a comma. Example: "UPDATE salesreceipt Set ,TimeModified=..." becomes
                        ' "UPDATE salesreceipt Set TimeModified=...". LSData is always appended
                        ' before this line, so the SET list is never empty, even for a receipt
                        ' whose optional fields are all blank.
                        oraInsertCmd = oraInsertCmd.Replace("UPDATE salesreceipt Set ,", "UPDATE salesreceipt Set ")
                        ' Oracle stores the empty LSData value bound just above as NULL, so every
                        ' update clears that column. TxnID is added last because its placeholder
                        ' is the last one in the text, after the whole SET list.
                        .Parameters.Add(New OracleParameter("TxnID", If(receipt.TxnID, ""))) : oraInsertCmd &= " WHERE TxnID=:TxnID"

                        ' The connection is assigned after the parameters. Order within this block
                        ' does not matter, since nothing runs until ExecuteNonQuery.
                        .Connection = oConnOracle
                        ' Text is the default command type. Setting it states that CommandText is
                        ' raw SQL with :name placeholders, not a procedure name.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only after the final WHERE fragment, so the
                        ' command carries the finished UPDATE. Assigning it earlier would freeze a
                        ' partial string.
                        .CommandText = oraInsertCmd
                    End With

                    ' Rows affected is not read. gRowsUpdated below counts receipts, not rows,
                    ' even when the WHERE matched several.
                    commandOracle.ExecuteNonQuery()
                    ' The update command is disposed before the counter moves. If ExecuteNonQuery
                    ' throws, this line is skipped and the Catch disposes it instead.
                    commandOracle.Dispose()

                    ' Reached only when ExecuteNonQuery returned without throwing. A failed update
                    ' leaves the counter unchanged.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'Insert records
                    oraInsertField = ""
                    ' Both lists are cleared per receipt. Without the reset, the previous
                    ' receipt's columns and placeholders would be prepended to this one's, and the
                    ' counts would no longer match the parameters.
                    oraInsertParam = ""
                    ' Same skip-when-empty rule as the update. Absent fields are left out of both
                    ' lists, so those columns get their table default or NULL.
                    oraInsertCmd = "INSERT INTO salesreceipt ( "

                    ' Positional binding applies here too. Each line appends the parameter, the
                    ' column and the placeholder together.
                    commandOracle = New OracleCommand()
                    ' As in the update branch, this With block only builds text and parameters.
                    ' Nothing is sent until after End With.
                    With commandOracle
                        ' The command is new here too, so the first parameter added below takes
                        ' position 1.
                        .Parameters.Clear()

                        ' TxnID is the only column written without a leading comma, so it opens
                        ' both lists. Example: with only TxnID and TotalAmount filled, the
                        ' statement is INSERT INTO salesreceipt ( TxnID,TotalAmount ) VALUES (
                        ' :TxnID,:TotalAmount ).
                        If receipt.TxnID <> "" Then .Parameters.Add(New OracleParameter("TxnID", receipt.TxnID)) : oraInsertField &= "TxnID" : oraInsertParam &= ":TxnID"
                        ' From here on each column and each placeholder starts with a comma. If
                        ' TxnID was empty, both lists begin with a comma, and the TrimStart calls
                        ' at the end remove it from each.
                        If receipt.TimeCreated <> "" Then .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(receipt.TimeCreated))) : oraInsertField &= ",TimeCreated" : oraInsertParam &= ",:TimeCreated"
                        ' TimeModified is parsed with Convert.ToDateTime under the current
                        ' culture, as in the update branch.
                        If receipt.TimeModified <> "" Then .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(receipt.TimeModified))) : oraInsertField &= ",TimeModified" : oraInsertParam &= ",:TimeModified"
                        ' EditSequence is text, as in the update branch.
                        If receipt.EditSequence <> "" Then .Parameters.Add(New OracleParameter("EditSequence", receipt.EditSequence)) : oraInsertField &= ",EditSequence" : oraInsertParam &= ",:EditSequence"
                        If receipt.TxnNumber <> "" Then .Parameters.Add(New OracleParameter("TxnNumber", receipt.TxnNumber)) : oraInsertField &= ",TxnNumber" : oraInsertParam &= ",:TxnNumber"
                        ' On insert an empty field is simply absent. A missing FullName leaves
                        ' that column at its table default, whereas an update would keep an older
                        ' stored value.
                        If receipt.CustomerRef_ListID <> "" Then .Parameters.Add(New OracleParameter("CustomerRef_ListID", receipt.CustomerRef_ListID)) : oraInsertField &= ",CustomerRef_ListID" : oraInsertParam &= ",:CustomerRef_ListID"
                        If receipt.CustomerRef_FullName <> "" Then .Parameters.Add(New OracleParameter("CustomerRef_FullName", receipt.CustomerRef_FullName)) : oraInsertField &= ",CustomerRef_FullName" : oraInsertParam &= ",:CustomerRef_FullName"
                        If receipt.ClassRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ClassRef_ListID", receipt.ClassRef_ListID)) : oraInsertField &= ",ClassRef_ListID" : oraInsertParam &= ",:ClassRef_ListID"
                        If receipt.ClassRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ClassRef_FullName", receipt.ClassRef_FullName)) : oraInsertField &= ",ClassRef_FullName" : oraInsertParam &= ",:ClassRef_FullName"
                        If receipt.TemplateRef_ListID <> "" Then .Parameters.Add(New OracleParameter("TemplateRef_ListID", receipt.TemplateRef_ListID)) : oraInsertField &= ",TemplateRef_ListID" : oraInsertParam &= ",:TemplateRef_ListID"
                        If receipt.TemplateRef_FullName <> "" Then .Parameters.Add(New OracleParameter("TemplateRef_FullName", receipt.TemplateRef_FullName)) : oraInsertField &= ",TemplateRef_FullName" : oraInsertParam &= ",:TemplateRef_FullName"
                        ' TxnDate is parsed under the current culture before the insert is built.
                        ' Text it cannot read stops the receipt here, with no row written.
                        If receipt.TxnDate <> "" Then .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(receipt.TxnDate))) : oraInsertField &= ",TxnDate" : oraInsertParam &= ",:TxnDate"
                        ' RefNumber is text and is written only when present.
                        If receipt.RefNumber <> "" Then .Parameters.Add(New OracleParameter("RefNumber", receipt.RefNumber)) : oraInsertField &= ",RefNumber" : oraInsertParam &= ",:RefNumber"
                        If receipt.BillAddress_Addr1 <> "" Then .Parameters.Add(New OracleParameter(",BillAddress_Addr1", receipt.BillAddress_Addr1)) : oraInsertField &= ",BillAddress_Addr1" : oraInsertParam &= ",:BillAddress_Addr1"
                        ' The remaining bill address fields each add one column and one
                        ' placeholder, so a receipt with only Addr2 and City contributes exactly
                        ' two columns to this block.
                        If receipt.BillAddress_Addr2 <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Addr2", receipt.BillAddress_Addr2)) : oraInsertField &= ",BillAddress_Addr2" : oraInsertParam &= ",:BillAddress_Addr2"
                        If receipt.BillAddress_Addr3 <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Addr3", receipt.BillAddress_Addr3)) : oraInsertField &= ",BillAddress_Addr3" : oraInsertParam &= ",:BillAddress_Addr3"
                        If receipt.BillAddress_Addr4 <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Addr4", receipt.BillAddress_Addr4)) : oraInsertField &= ",BillAddress_Addr4" : oraInsertParam &= ",:BillAddress_Addr4"
                        If receipt.BillAddress_Addr5 <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Addr5", receipt.BillAddress_Addr5)) : oraInsertField &= ",BillAddress_Addr5" : oraInsertParam &= ",:BillAddress_Addr5"
                        If receipt.BillAddress_City <> "" Then .Parameters.Add(New OracleParameter("BillAddress_City", receipt.BillAddress_City)) : oraInsertField &= ",BillAddress_City" : oraInsertParam &= ",:BillAddress_City"
                        If receipt.BillAddress_State <> "" Then .Parameters.Add(New OracleParameter("BillAddress_State", receipt.BillAddress_State)) : oraInsertField &= ",BillAddress_State" : oraInsertParam &= ",:BillAddress_State"
                        If receipt.BillAddress_PostalCode <> "" Then .Parameters.Add(New OracleParameter("BillAddress_PostalCode", receipt.BillAddress_PostalCode)) : oraInsertField &= ",BillAddress_PostalCode" : oraInsertParam &= ",:BillAddress_PostalCode"
                        If receipt.BillAddress_Country <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Country", receipt.BillAddress_Country)) : oraInsertField &= ",BillAddress_Country" : oraInsertParam &= ",:BillAddress_Country"
                        If receipt.BillAddress_Note <> "" Then .Parameters.Add(New OracleParameter("BillAddress_Note", receipt.BillAddress_Note)) : oraInsertField &= ",BillAddress_Note" : oraInsertParam &= ",:BillAddress_Note"
                        ' The ship address block mirrors the bill address block in the insert as
                        ' well.
                        If receipt.ShipAddress_Addr1 <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Addr1", receipt.ShipAddress_Addr1)) : oraInsertField &= ",ShipAddress_Addr1" : oraInsertParam &= ",:ShipAddress_Addr1"
                        If receipt.ShipAddress_Addr2 <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Addr2", receipt.ShipAddress_Addr2)) : oraInsertField &= ",ShipAddress_Addr2" : oraInsertParam &= ",:ShipAddress_Addr2"
                        If receipt.ShipAddress_Addr3 <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Addr3", receipt.ShipAddress_Addr3)) : oraInsertField &= ",ShipAddress_Addr3" : oraInsertParam &= ",:ShipAddress_Addr3"
                        If receipt.ShipAddress_Addr4 <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Addr4", receipt.ShipAddress_Addr4)) : oraInsertField &= ",ShipAddress_Addr4" : oraInsertParam &= ",:ShipAddress_Addr4"
                        If receipt.ShipAddress_Addr5 <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Addr5", receipt.ShipAddress_Addr5)) : oraInsertField &= ",ShipAddress_Addr5" : oraInsertParam &= ",:ShipAddress_Addr5"
                        If receipt.ShipAddress_City <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_City", receipt.ShipAddress_City)) : oraInsertField &= ",ShipAddress_City" : oraInsertParam &= ",:ShipAddress_City"
                        If receipt.ShipAddress_State <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_State", receipt.ShipAddress_State)) : oraInsertField &= ",ShipAddress_State" : oraInsertParam &= ",:ShipAddress_State"
                        If receipt.ShipAddress_PostalCode <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", receipt.ShipAddress_PostalCode)) : oraInsertField &= ",ShipAddress_PostalCode" : oraInsertParam &= ",:ShipAddress_PostalCode"
                        If receipt.ShipAddress_Country <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Country", receipt.ShipAddress_Country)) : oraInsertField &= ",ShipAddress_Country" : oraInsertParam &= ",:ShipAddress_Country"
                        If receipt.ShipAddress_Note <> "" Then .Parameters.Add(New OracleParameter("ShipAddress_Note", receipt.ShipAddress_Note)) : oraInsertField &= ",ShipAddress_Note" : oraInsertParam &= ",:ShipAddress_Note"

                        ' IsPending is sent as the text in the receipt, as on update.
                        If receipt.IsPending <> "" Then .Parameters.Add(New OracleParameter("IsPending", receipt.IsPending)) : oraInsertField &= ",IsPending" : oraInsertParam &= ",:IsPending"
                        ' CheckNumber is text with no parse.
                        If receipt.CheckNumber <> "" Then .Parameters.Add(New OracleParameter("CheckNumber", receipt.CheckNumber)) : oraInsertField &= ",CheckNumber" : oraInsertParam &= ",:CheckNumber"
                        If receipt.PaymentMethodRef_ListID <> "" Then .Parameters.Add(New OracleParameter("PaymentMethodRef_ListID", receipt.PaymentMethodRef_ListID)) : oraInsertField &= ",PaymentMethodRef_ListID" : oraInsertParam &= ",:PaymentMethodRef_ListID"
                        If receipt.PaymentMethodRef_FullName <> "" Then .Parameters.Add(New OracleParameter("PaymentMethodRef_FullName", receipt.PaymentMethodRef_FullName)) : oraInsertField &= ",PaymentMethodRef_FullName" : oraInsertParam &= ",:PaymentMethodRef_FullName"
                        ' DueDate uses the culture-dependent parse, so its behaviour matches the
                        ' update branch exactly.
                        If receipt.DueDate <> "" Then .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(receipt.DueDate))) : oraInsertField &= ",DueDate" : oraInsertParam &= ",:DueDate"
                        If receipt.SalesRepRef_ListID <> "" Then .Parameters.Add(New OracleParameter("SalesRepRef_ListID", receipt.SalesRepRef_ListID)) : oraInsertField &= ",SalesRepRef_ListID" : oraInsertParam &= ",:SalesRepRef_ListID"
                        If receipt.SalesRepRef_FullName <> "" Then .Parameters.Add(New OracleParameter("SalesRepRef_FullName", receipt.SalesRepRef_FullName)) : oraInsertField &= ",SalesRepRef_FullName" : oraInsertParam &= ",:SalesRepRef_FullName"
                        ' ShipDate is parsed the same way. A failure discards everything appended
                        ' so far for this receipt.
                        If receipt.ShipDate <> "" Then .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(receipt.ShipDate))) : oraInsertField &= ",ShipDate" : oraInsertParam &= ",:ShipDate"
                        If receipt.ShipMethodRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", receipt.ShipMethodRef_ListID)) : oraInsertField &= ",ShipMethodRef_ListID" : oraInsertParam &= ",:ShipMethodRef_ListID"
                        If receipt.ShipMethodRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", receipt.ShipMethodRef_FullName)) : oraInsertField &= ",ShipMethodRef_FullName" : oraInsertParam &= ",:ShipMethodRef_FullName"

                        ' FOB is free text.
                        If receipt.FOB <> "" Then .Parameters.Add(New OracleParameter("FOB", receipt.FOB)) : oraInsertField &= ",FOB" : oraInsertParam &= ",:FOB"
                        ' Numeric fields convert the same way as in the update branch. A value
                        ' that does not parse throws before the insert runs, so no partial row is
                        ' written.
                        If receipt.Subtotal <> "" Then .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(receipt.Subtotal, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",Subtotal" : oraInsertParam &= ",:Subtotal"
                        ' The item sales tax pair is text, one column per non-empty half.
                        If receipt.ItemSalesTaxRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", receipt.ItemSalesTaxRef_ListID)) : oraInsertField &= ",ItemSalesTaxRef_ListID" : oraInsertParam &= ",:ItemSalesTaxRef_ListID"
                        If receipt.ItemSalesTaxRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", receipt.ItemSalesTaxRef_FullName)) : oraInsertField &= ",ItemSalesTaxRef_FullName" : oraInsertParam &= ",:ItemSalesTaxRef_FullName"
                        ' SalesTaxPercentage "8.5" becomes 8.5 under the invariant culture,
                        ' independent of the machine's regional settings.
                        If receipt.SalesTaxPercentage <> "" Then .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(receipt.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",SalesTaxPercentage" : oraInsertParam &= ",:SalesTaxPercentage"
                        If receipt.SalesTaxTotal <> "" Then .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(receipt.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",SalesTaxTotal" : oraInsertParam &= ",:SalesTaxTotal"
                        ' A TotalAmount of "1,234.50" inserts 1234.50. An empty TotalAmount leaves
                        ' the column to its default.
                        If receipt.TotalAmount <> "" Then .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(receipt.TotalAmount, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",TotalAmount" : oraInsertParam &= ",:TotalAmount"
                        If receipt.CurrencyRef_ListID <> "" Then .Parameters.Add(New OracleParameter("CurrencyRef_ListID", receipt.CurrencyRef_ListID)) : oraInsertField &= ",CurrencyRef_ListID" : oraInsertParam &= ",:CurrencyRef_ListID"
                        If receipt.CurrencyRef_FullName <> "" Then .Parameters.Add(New OracleParameter("CurrencyRef_FullName", receipt.CurrencyRef_FullName)) : oraInsertField &= ",CurrencyRef_FullName" : oraInsertParam &= ",:CurrencyRef_FullName"
                        ' ExchangeRate is parsed to Decimal so all its digits are kept.
                        If receipt.ExchangeRate <> "" Then .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(receipt.ExchangeRate, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",ExchangeRate" : oraInsertParam &= ",:ExchangeRate"
                        If receipt.TotalAmountInHomeCurrency <> "" Then .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(receipt.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",TotalAmountInHomeCurrency" : oraInsertParam &= ",:TotalAmountInHomeCurrency"
                        ' Memo is text. When empty it is not in the column list at all.
                        If receipt.Memo <> "" Then .Parameters.Add(New OracleParameter("Memo", receipt.Memo)) : oraInsertField &= ",Memo" : oraInsertParam &= ",:Memo"
                        If receipt.CustomerMsgRef_ListID <> "" Then .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", receipt.CustomerMsgRef_ListID)) : oraInsertField &= ",CustomerMsgRef_ListID" : oraInsertParam &= ",:CustomerMsgRef_ListID"
                        If receipt.CustomerMsgRef_FullName <> "" Then .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", receipt.CustomerMsgRef_FullName)) : oraInsertField &= ",CustomerMsgRef_FullName" : oraInsertParam &= ",:CustomerMsgRef_FullName"
                        ' The print, email and tax-included flags stay text on insert too.
                        If receipt.IsToBePrinted <> "" Then .Parameters.Add(New OracleParameter("IsToBePrinted", receipt.IsToBePrinted)) : oraInsertField &= ",IsToBePrinted" : oraInsertParam &= ",:IsToBePrinted"
                        If receipt.IsToBeEmailed <> "" Then .Parameters.Add(New OracleParameter("IsToBeEmailed", receipt.IsToBeEmailed)) : oraInsertField &= ",IsToBeEmailed" : oraInsertParam &= ",:IsToBeEmailed"
                        If receipt.IsTaxIncluded <> "" Then .Parameters.Add(New OracleParameter("IsTaxIncluded", receipt.IsTaxIncluded)) : oraInsertField &= ",IsTaxIncluded" : oraInsertParam &= ",:IsTaxIncluded"
                        ' The customer sales tax code pair is written independently.
                        If receipt.CustSalesTaxCodeRef_ListID <> "" Then .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", receipt.CustSalesTaxCodeRef_ListID)) : oraInsertField &= ",CustSalesTaxCodeRef_ListID" : oraInsertParam &= ",:CustSalesTaxCodeRef_ListID"
                        If receipt.CustSalesTaxCodeRef_FullName <> "" Then .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", receipt.CustSalesTaxCodeRef_FullName)) : oraInsertField &= ",CustSalesTaxCodeRef_FullName" : oraInsertParam &= ",:CustSalesTaxCodeRef_FullName"
                        ' The deposit account pair is handled the same as on update.
                        If receipt.DepositToAccountRef_ListID <> "" Then .Parameters.Add(New OracleParameter("DepositToAccountRef_ListID", receipt.DepositToAccountRef_ListID)) : oraInsertField &= ",DepositToAccountRef_ListID" : oraInsertParam &= ",:DepositToAccountRef_ListID"
                        If receipt.DepositToAccountRef_FullName <> "" Then .Parameters.Add(New OracleParameter("DepositToAccountRef_FullName", receipt.DepositToAccountRef_FullName)) : oraInsertField &= ",DepositToAccountRef_FullName" : oraInsertParam &= ",:DepositToAccountRef_FullName"

                        ' The CCTII_ block on insert matches the update block field for field,
                        ' with every value as text.
                        If receipt.CCTII_CreditCardNumber <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardNumber", receipt.CCTII_CreditCardNumber)) : oraInsertField &= ",CCTII_CreditCardNumber" : oraInsertParam &= ",:CCTII_CreditCardNumber"
                        If receipt.CCTII_ExpirationMonth <> "" Then .Parameters.Add(New OracleParameter("CCTII_ExpirationMonth", receipt.CCTII_ExpirationMonth)) : oraInsertField &= ",CCTII_ExpirationMonth" : oraInsertParam &= ",:CCTII_ExpirationMonth"
                        If receipt.CCTII_ExpirationYear <> "" Then .Parameters.Add(New OracleParameter("CCTII_ExpirationYear", receipt.CCTII_ExpirationYear)) : oraInsertField &= ",CCTII_ExpirationYear" : oraInsertParam &= ",:CCTII_ExpirationYear"
                        If receipt.CCTII_NameOnCard <> "" Then .Parameters.Add(New OracleParameter("CCTII_NameOnCard", receipt.CCTII_NameOnCard)) : oraInsertField &= ",CCTII_NameOnCard" : oraInsertParam &= ",:CCTII_NameOnCard"
                        If receipt.CCTII_CreditCardAddress <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardAddress", receipt.CCTII_CreditCardAddress)) : oraInsertField &= ",CCTII_CreditCardAddress" : oraInsertParam &= ",:CCTII_CreditCardAddress"
                        If receipt.CCTII_CreditCardPostalCode <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardPostalCode", receipt.CCTII_CreditCardPostalCode)) : oraInsertField &= ",CCTII_CreditCardPostalCode" : oraInsertParam &= ",:CCTII_CreditCardPostalCode"
                        If receipt.CCTII_CommercialCardCode <> "" Then .Parameters.Add(New OracleParameter("CCTII_CommercialCardCode", receipt.CCTII_CommercialCardCode)) : oraInsertField &= ",CCTII_CommercialCardCode" : oraInsertParam &= ",:CCTII_CommercialCardCode"
                        If receipt.CCTII_TransactionMode <> "" Then .Parameters.Add(New OracleParameter("CCTII_TransactionMode", receipt.CCTII_TransactionMode)) : oraInsertField &= ",CCTII_TransactionMode" : oraInsertParam &= ",:CCTII_TransactionMode"
                        If receipt.CCTII_CreditCardTxnType <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardTxnType", receipt.CCTII_CreditCardTxnType)) : oraInsertField &= ",CCTII_CreditCardTxnType" : oraInsertParam &= ",:CCTII_CreditCardTxnType"

                        ' The CCTRI_ block follows the same rule as on update: all text except the
                        ' authorization time.
                        If receipt.CCTRI_ResultCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ResultCode", receipt.CCTRI_ResultCode)) : oraInsertField &= ",CCTRI_ResultCode" : oraInsertParam &= ",:CCTRI_ResultCode"
                        If receipt.CCTRI_ResultMessage <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ResultMessage", receipt.CCTRI_ResultMessage)) : oraInsertField &= ",CCTRI_ResultMessage" : oraInsertParam &= ",:CCTRI_ResultMessage"
                        If receipt.CCTRI_CreditCardTransID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_CreditCardTransID", receipt.CCTRI_CreditCardTransID)) : oraInsertField &= ",CCTRI_CreditCardTransID" : oraInsertParam &= ",:CCTRI_CreditCardTransID"
                        If receipt.CCTRI_MerchantAccountNumber <> "" Then .Parameters.Add(New OracleParameter("CCTRI_MerchantAccountNumber", receipt.CCTRI_MerchantAccountNumber)) : oraInsertField &= ",CCTRI_MerchantAccountNumber" : oraInsertParam &= ",:CCTRI_MerchantAccountNumber"
                        If receipt.CCTRI_AuthorizationCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AuthorizationCode", receipt.CCTRI_AuthorizationCode)) : oraInsertField &= ",CCTRI_AuthorizationCode" : oraInsertParam &= ",:CCTRI_AuthorizationCode"
                        If receipt.CCTRI_AVSStreet <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AVSStreet", receipt.CCTRI_AVSStreet)) : oraInsertField &= ",CCTRI_AVSStreet" : oraInsertParam &= ",:CCTRI_AVSStreet"
                        If receipt.CCTRI_AVSZip <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AVSZip", receipt.CCTRI_AVSZip)) : oraInsertField &= ",CCTRI_AVSZip" : oraInsertParam &= ",:CCTRI_AVSZip"
                        If receipt.CCTRI_CardSecurityCodeMatch <> "" Then .Parameters.Add(New OracleParameter("CCTRI_CardSecurityCodeMatch", receipt.CCTRI_CardSecurityCodeMatch)) : oraInsertField &= ",CCTRI_CardSecurityCodeMatch" : oraInsertParam &= ",:CCTRI_CardSecurityCodeMatch"
                        If receipt.CCTRI_ReconBatchID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ReconBatchID", receipt.CCTRI_ReconBatchID)) : oraInsertField &= ",CCTRI_ReconBatchID" : oraInsertParam &= ",:CCTRI_ReconBatchID"
                        If receipt.CCTRI_PaymentGroupingCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_PaymentGroupingCode", receipt.CCTRI_PaymentGroupingCode)) : oraInsertField &= ",CCTRI_PaymentGroupingCode" : oraInsertParam &= ",:CCTRI_PaymentGroupingCode"
                        If receipt.CCTRI_PaymentStatus <> "" Then .Parameters.Add(New OracleParameter("CCTRI_PaymentStatus", receipt.CCTRI_PaymentStatus)) : oraInsertField &= ",CCTRI_PaymentStatus" : oraInsertParam &= ",:CCTRI_PaymentStatus"
                        ' This is the only CCTRI_ value parsed before the insert runs. A parse
                        ' failure leaves no row for this receipt.
                        If receipt.CCTRI_TxnAuthorizationTime <> "" Then .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(receipt.CCTRI_TxnAuthorizationTime))) : oraInsertField &= ",CCTRI_TxnAuthorizationTime" : oraInsertParam &= ",:CCTRI_TxnAuthorizationTime"
                        If receipt.CCTRI_TxnAuthorizationStamp <> "" Then .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationStamp", receipt.CCTRI_TxnAuthorizationStamp)) : oraInsertField &= ",CCTRI_TxnAuthorizationStamp" : oraInsertParam &= ",:CCTRI_TxnAuthorizationStamp"
                        If receipt.CCTRI_ClientTransID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ClientTransID", receipt.CCTRI_ClientTransID)) : oraInsertField &= ",CCTRI_ClientTransID" : oraInsertParam &= ",:CCTRI_ClientTransID"
                        ' Other is written as text, and only when present.
                        If receipt.Other <> "" Then .Parameters.Add(New OracleParameter("Other", receipt.Other)) : oraInsertField &= ",Other" : oraInsertParam &= ",:Other"
                        ' ExternalGUID is sent as given, not parsed as a Guid.
                        If receipt.ExternalGUID <> "" Then .Parameters.Add(New OracleParameter("ExternalGUID", receipt.ExternalGUID)) : oraInsertField &= ",ExternalGUID" : oraInsertParam &= ",:ExternalGUID"
                        ' Custom fields 1 to 15 are appended in numeric order. Each empty one is
                        ' left out, so its column takes its default.
                        If receipt.CustomField1 <> "" Then .Parameters.Add(New OracleParameter("CustomField1", receipt.CustomField1)) : oraInsertField &= ",CustomField1" : oraInsertParam &= ",:CustomField1"
                        If receipt.CustomField2 <> "" Then .Parameters.Add(New OracleParameter("CustomField2", receipt.CustomField2)) : oraInsertField &= ",CustomField2" : oraInsertParam &= ",:CustomField2"
                        If receipt.CustomField3 <> "" Then .Parameters.Add(New OracleParameter("CustomField3", receipt.CustomField3)) : oraInsertField &= ",CustomField3" : oraInsertParam &= ",:CustomField3"
                        If receipt.CustomField4 <> "" Then .Parameters.Add(New OracleParameter("CustomField4", receipt.CustomField4)) : oraInsertField &= ",CustomField4" : oraInsertParam &= ",:CustomField4"
                        If receipt.CustomField5 <> "" Then .Parameters.Add(New OracleParameter("CustomField5", receipt.CustomField5)) : oraInsertField &= ",CustomField5" : oraInsertParam &= ",:CustomField5"
                        If receipt.CustomField6 <> "" Then .Parameters.Add(New OracleParameter("CustomField6", receipt.CustomField6)) : oraInsertField &= ",CustomField6" : oraInsertParam &= ",:CustomField6"
                        If receipt.CustomField7 <> "" Then .Parameters.Add(New OracleParameter("CustomField7", receipt.CustomField7)) : oraInsertField &= ",CustomField7" : oraInsertParam &= ",:CustomField7"
                        If receipt.CustomField8 <> "" Then .Parameters.Add(New OracleParameter("CustomField8", receipt.CustomField8)) : oraInsertField &= ",CustomField8" : oraInsertParam &= ",:CustomField8"
                        If receipt.CustomField9 <> "" Then .Parameters.Add(New OracleParameter("CustomField9", receipt.CustomField9)) : oraInsertField &= ",CustomField9" : oraInsertParam &= ",:CustomField9"
                        If receipt.CustomField10 <> "" Then .Parameters.Add(New OracleParameter("CustomField10", receipt.CustomField10)) : oraInsertField &= ",CustomField10" : oraInsertParam &= ",:CustomField10"
                        If receipt.CustomField11 <> "" Then .Parameters.Add(New OracleParameter("CustomField11", receipt.CustomField11)) : oraInsertField &= ",CustomField11" : oraInsertParam &= ",:CustomField11"
                        If receipt.CustomField12 <> "" Then .Parameters.Add(New OracleParameter("CustomField12", receipt.CustomField12)) : oraInsertField &= ",CustomField12" : oraInsertParam &= ",:CustomField12"
                        If receipt.CustomField13 <> "" Then .Parameters.Add(New OracleParameter("CustomField13", receipt.CustomField13)) : oraInsertField &= ",CustomField13" : oraInsertParam &= ",:CustomField13"
                        If receipt.CustomField14 <> "" Then .Parameters.Add(New OracleParameter("CustomField14", receipt.CustomField14)) : oraInsertField &= ",CustomField14" : oraInsertParam &= ",:CustomField14"
                        If receipt.CustomField15 <> "" Then .Parameters.Add(New OracleParameter("CustomField15", receipt.CustomField15)) : oraInsertField &= ",CustomField15" : oraInsertParam &= ",:CustomField15"
                        ' The insert has no LSData column, so a newly inserted row keeps that
                        ' column's default.
                        If receipt.UserData <> "" Then .Parameters.Add(New OracleParameter("UserData", receipt.UserData)) : oraInsertField &= ",UserData" : oraInsertParam &= ",:UserData"

                        ' Closes the statement by joining the two lists. Both must hold the same
                        ' number of entries, or Oracle rejects the statement.
                        oraInsertCmd &= oraInsertField.TrimStart(","c) & " ) VALUES ( " & oraInsertParam.TrimStart(","c) & " )"

                        ' The connection is the same one used by the probe and by the other
                        ' passes. The command does not open it.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' Assigned after the join above, so the command carries the full INSERT. A
                        ' receipt with every field empty gives "INSERT INTO salesreceipt (  )
                        ' VALUES (  )", which Oracle rejects, and the Catch logs it.
                        .CommandText = oraInsertCmd
                    End With

                    ' A duplicate key or any other Oracle error throws here and goes to the Catch
                    ' below.
                    commandOracle.ExecuteNonQuery()
                    ' Disposed only on success. A throwing ExecuteNonQuery skips this line and the
                    ' Catch disposes the command.
                    commandOracle.Dispose()

                    ' Counts only inserts that completed. Together with gRowsUpdated it gives the
                    ' receipts written, which can be lower than gRecordSent when some fail.
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' commandOracle is whichever command was assigned last: the probe, the update or
                ' the insert. After a parse failure it is the command built so far, which never
                ' ran.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The log records the TxnID, the SQL text with placeholders only, and the
                ' exception message. Bound values do not appear in it. The loop then continues
                ' with the next receipt.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & receipt.TxnID & ". " & oraInsertCmd & " " & ex.Message, gMyName, False)
                ' The same message is also passed to NewError with TableNameQB. The error does not
                ' stop the remaining receipts.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try
        Next receipt

        ' Child rows are written in separate passes after every header row has been sent. A
        ' receipt's lines are still written even if its own header update or insert failed above.
        If gSupportSubTablesPopulate Then
            ' First pass: plain line items for every receipt. Groups and the lines inside them
            ' follow in a second pass, after all receipts' plain lines.
            For Each receipt In _salesReceiptList
                ' A receipt with no lines gets only the delete, not the inserts. Any line rows
                ' already stored for its TxnID are removed.
                If receipt.salesReceiptLineRetList.Count > 0 Then
                    ' This Try covers the cancel check, the delete, the status event and every
                    ' line of one receipt. An error in any of them skips only this receipt's
                    ' lines.
                    Try
                        ' Cancel is checked once per receipt in this pass as well. Stopping here
                        ' keeps the lines of receipts already handled and skips the group pass.
                        If gCancel Then
                            ' CancelEvent is raised once before leaving. Handlers run
                            ' synchronously, so the caller sees it before OraclePopulate returns.
                            RaiseEvent CancelEvent()
                            ' Leaving here skips the rest of this pass and the whole group pass.
                            ' Group rows for every receipt stay as they were before this call.
                            Exit Sub
                        End If

                        ' Runs before any insert for this receipt, so re-sending a receipt
                        ' replaces its lines rather than adding a second copy. If this call
                        ' throws, the Catch skips the receipt and no lines are inserted for it.
                        DeleteChildRecordFromDB("salesreceiptlineret", receipt.TxnID)

                        ' The status text is raised once per receipt. The record counter below
                        ' restarts with each receipt.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineRet")

                        ' Declared inside the Try, so each receipt starts its own count from zero.
                        Dim TotalItems As Long = 0
                        ' Counts lines attempted for this receipt, not lines written.
                        Dim ProcessedItems As Long = 0
                        ' Progress here is counted within one receipt. A receipt with 3 lines
                        ' reports 1 of 3, 2 of 3 and 3 of 3, then the next receipt starts again at
                        ' 1.
                        TotalItems = receipt.salesReceiptLineRetList.Count

                        ' One Try covers all lines of the receipt. A failed line stops the rest of
                        ' that receipt's lines, while the lines already inserted and the earlier
                        ' delete stay in effect. The next receipt is still processed.
                        For Each lineRet In receipt.salesReceiptLineRetList
                            ' Incremented before the line is built, so the count includes a line
                            ' whose insert then fails.
                            ProcessedItems += 1
                            ' The counts go out as Long values, so receipts with very many lines
                            ' cannot overflow the counter.
                            RaiseEvent RecordEvent(ProcessedItems, TotalItems)

                            ' Both lists are reset for every line. Otherwise the previous line's
                            ' columns would be carried into this line's INSERT.
                            oraInsertField = ""
                            ' Placeholders restart empty for every line, so they stay paired with
                            ' the parameters of this line only.
                            oraInsertParam = ""
                            ' Same column and placeholder pairing as the header insert, started
                            ' empty for every line.
                            oraInsertCmd = "INSERT INTO salesreceiptlineret ( "

                            ' A new command is made per line and disposed after it runs, so no
                            ' parameters carry over between lines.
                            commandOracle = New OracleCommand()
                            With commandOracle
                                ' The command is new, so the first parameter added below takes
                                ' position 1.
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a leading comma.
                                If lineRet.TxnLineID <> "" Then .Parameters.Add(New OracleParameter("TxnLineID", lineRet.TxnLineID)) : oraInsertField &= "TxnLineID" : oraInsertParam &= ":TxnLineID"
                                ' The item reference pair is text, each half only when non-empty.
                                If lineRet.ItemRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ItemRef_ListID", lineRet.ItemRef_ListID)) : oraInsertField &= ",ItemRef_ListID" : oraInsertParam &= ",:ItemRef_ListID"
                                If lineRet.ItemRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ItemRef_FullName", lineRet.ItemRef_FullName)) : oraInsertField &= ",ItemRef_FullName" : oraInsertParam &= ",:ItemRef_FullName"
                                ' The Desc property is written to the Description column, and the
                                ' parameter name matches the column, not the property. DESC is a
                                ' reserved word in Oracle SQL.
                                If lineRet.Desc <> "" Then .Parameters.Add(New OracleParameter("Description", lineRet.Desc)) : oraInsertField &= ",Description" : oraInsertParam &= ",:Description"
                                ' Quantity, Rate, RatePercent, Amount and TaxAmount are converted
                                ' to Decimal, and ServiceDate and the authorization time to
                                ' DateTime. Every other field is sent as text.
                                If lineRet.Quantity <> "" Then .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(lineRet.Quantity, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",Quantity" : oraInsertParam &= ",:Quantity"
                                ' UnitOfMeasure is text.
                                If lineRet.UnitOfMeasure <> "" Then .Parameters.Add(New OracleParameter("UnitOfMeasure", lineRet.UnitOfMeasure)) : oraInsertField &= ",UnitOfMeasure" : oraInsertParam &= ",:UnitOfMeasure"
                                If lineRet.OverrideUOMSetRef_ListID <> "" Then .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", lineRet.OverrideUOMSetRef_ListID)) : oraInsertField &= ",OverrideUOMSetRef_ListID" : oraInsertParam &= ",:OverrideUOMSetRef_ListID"
                                If lineRet.OverrideUOMSetRef_FullName <> "" Then .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", lineRet.OverrideUOMSetRef_FullName)) : oraInsertField &= ",OverrideUOMSetRef_FullName" : oraInsertParam &= ",:OverrideUOMSetRef_FullName"
                                ' Rate and RatePercent are separate columns, each converted only
                                ' when present, so a line may carry either, both or neither.
                                If lineRet.Rate <> "" Then .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(lineRet.Rate, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",Rate" : oraInsertParam &= ",:Rate"
                                ' RatePercent "10" becomes 10. The value is not divided by 100
                                ' here.
                                If lineRet.RatePercent <> "" Then .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(lineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",RatePercent" : oraInsertParam &= ",:RatePercent"
                                If lineRet.ClassRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ClassRef_ListID", lineRet.ClassRef_ListID)) : oraInsertField &= ",ClassRef_ListID" : oraInsertParam &= ",:ClassRef_ListID"
                                If lineRet.ClassRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ClassRef_FullName", lineRet.ClassRef_FullName)) : oraInsertField &= ",ClassRef_FullName" : oraInsertParam &= ",:ClassRef_FullName"
                                ' Amount "-15.00" parses to -15.00, because the invariant parse
                                ' accepts a leading minus sign.
                                If lineRet.Amount <> "" Then .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(lineRet.Amount, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",Amount" : oraInsertParam &= ",:Amount"
                                ' TaxAmount uses the same invariant decimal parse as Amount.
                                If lineRet.TaxAmount <> "" Then .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(lineRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",TaxAmount" : oraInsertParam &= ",:TaxAmount"
                                ' The inventory site pair is text.
                                If lineRet.InvSiteRef_ListID <> "" Then .Parameters.Add(New OracleParameter("InvSiteRef_ListID", lineRet.InvSiteRef_ListID)) : oraInsertField &= ",InvSiteRef_ListID" : oraInsertParam &= ",:InvSiteRef_ListID"
                                If lineRet.InvSiteRef_FullName <> "" Then .Parameters.Add(New OracleParameter("InvSiteRef_FullName", lineRet.InvSiteRef_FullName)) : oraInsertField &= ",InvSiteRef_FullName" : oraInsertParam &= ",:InvSiteRef_FullName"
                                ' The site location pair is text, independent of the site pair
                                ' above it.
                                If lineRet.InvSiteLocRef_ListID <> "" Then .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", lineRet.InvSiteLocRef_ListID)) : oraInsertField &= ",InvSiteLocRef_ListID" : oraInsertParam &= ",:InvSiteLocRef_ListID"
                                If lineRet.InvSiteLocRef_FullName <> "" Then .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", lineRet.InvSiteLocRef_FullName)) : oraInsertField &= ",InvSiteLocRef_FullName" : oraInsertParam &= ",:InvSiteLocRef_FullName"
                                ' SerialNumber is text and is skipped when empty.
                                If lineRet.SerialNumber <> "" Then .Parameters.Add(New OracleParameter("SerialNumber", lineRet.SerialNumber)) : oraInsertField &= ",SerialNumber" : oraInsertParam &= ",:SerialNumber"
                                ' LotNumber is text.
                                If lineRet.LotNumber <> "" Then .Parameters.Add(New OracleParameter("LotNumber", lineRet.LotNumber)) : oraInsertField &= ",LotNumber" : oraInsertParam &= ",:LotNumber"
                                ' ServiceDate is parsed under the current culture. A failure here
                                ' stops this receipt's remaining lines, as the comment on the loop
                                ' describes.
                                If lineRet.ServiceDate <> "" Then .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(lineRet.ServiceDate))) : oraInsertField &= ",ServiceDate" : oraInsertParam &= ",:ServiceDate"
                                ' The line's sales tax code pair is text.
                                If lineRet.SalesTaxCodeRef_ListID <> "" Then .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", lineRet.SalesTaxCodeRef_ListID)) : oraInsertField &= ",SalesTaxCodeRef_ListID" : oraInsertParam &= ",:SalesTaxCodeRef_ListID"
                                If lineRet.SalesTaxCodeRef_FullName <> "" Then .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", lineRet.SalesTaxCodeRef_FullName)) : oraInsertField &= ",SalesTaxCodeRef_FullName" : oraInsertParam &= ",:SalesTaxCodeRef_FullName"
                                ' Other1 and Other2 are free text columns.
                                If lineRet.Other1 <> "" Then .Parameters.Add(New OracleParameter("Other1", lineRet.Other1)) : oraInsertField &= ",Other1" : oraInsertParam &= ",:Other1"
                                If lineRet.Other2 <> "" Then .Parameters.Add(New OracleParameter("Other2", lineRet.Other2)) : oraInsertField &= ",Other2" : oraInsertParam &= ",:Other2"

                                ' The line-level CCTII_ fields are all text, matching the header.
                                If lineRet.CCTII_CreditCardNumber <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardNumber", lineRet.CCTII_CreditCardNumber)) : oraInsertField &= ",CCTII_CreditCardNumber" : oraInsertParam &= ",:CCTII_CreditCardNumber"
                                If lineRet.CCTII_ExpirationMonth <> "" Then .Parameters.Add(New OracleParameter("CCTII_ExpirationMonth", lineRet.CCTII_ExpirationMonth)) : oraInsertField &= ",CCTII_ExpirationMonth" : oraInsertParam &= ",:CCTII_ExpirationMonth"
                                If lineRet.CCTII_ExpirationYear <> "" Then .Parameters.Add(New OracleParameter("CCTII_ExpirationYear", lineRet.CCTII_ExpirationYear)) : oraInsertField &= ",CCTII_ExpirationYear" : oraInsertParam &= ",:CCTII_ExpirationYear"
                                If lineRet.CCTII_NameOnCard <> "" Then .Parameters.Add(New OracleParameter("CCTII_NameOnCard", lineRet.CCTII_NameOnCard)) : oraInsertField &= ",CCTII_NameOnCard" : oraInsertParam &= ",:CCTII_NameOnCard"
                                If lineRet.CCTII_CreditCardAddress <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardAddress", lineRet.CCTII_CreditCardAddress)) : oraInsertField &= ",CCTII_CreditCardAddress" : oraInsertParam &= ",:CCTII_CreditCardAddress"
                                If lineRet.CCTII_CreditCardPostalCode <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardPostalCode", lineRet.CCTII_CreditCardPostalCode)) : oraInsertField &= ",CCTII_CreditCardPostalCode" : oraInsertParam &= ",:CCTII_CreditCardPostalCode"
                                If lineRet.CCTII_CommercialCardCode <> "" Then .Parameters.Add(New OracleParameter("CCTII_CommercialCardCode", lineRet.CCTII_CommercialCardCode)) : oraInsertField &= ",CCTII_CommercialCardCode" : oraInsertParam &= ",:CCTII_CommercialCardCode"
                                If lineRet.CCTII_TransactionMode <> "" Then .Parameters.Add(New OracleParameter("CCTII_TransactionMode", lineRet.CCTII_TransactionMode)) : oraInsertField &= ",CCTII_TransactionMode" : oraInsertParam &= ",:CCTII_TransactionMode"
                                If lineRet.CCTII_CreditCardTxnType <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardTxnType", lineRet.CCTII_CreditCardTxnType)) : oraInsertField &= ",CCTII_CreditCardTxnType" : oraInsertParam &= ",:CCTII_CreditCardTxnType"

                                ' The line-level CCTRI_ fields are text except the authorization
                                ' time further down.
                                If lineRet.CCTRI_ResultCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ResultCode", lineRet.CCTRI_ResultCode)) : oraInsertField &= ",CCTRI_ResultCode" : oraInsertParam &= ",:CCTRI_ResultCode"
                                If lineRet.CCTRI_ResultMessage <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ResultMessage", lineRet.CCTRI_ResultMessage)) : oraInsertField &= ",CCTRI_ResultMessage" : oraInsertParam &= ",:CCTRI_ResultMessage"
                                If lineRet.CCTRI_CreditCardTransID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_CreditCardTransID", lineRet.CCTRI_CreditCardTransID)) : oraInsertField &= ",CCTRI_CreditCardTransID" : oraInsertParam &= ",:CCTRI_CreditCardTransID"
                                If lineRet.CCTRI_MerchantAccountNumber <> "" Then .Parameters.Add(New OracleParameter("CCTRI_MerchantAccountNumber", lineRet.CCTRI_MerchantAccountNumber)) : oraInsertField &= ",CCTRI_MerchantAccountNumber" : oraInsertParam &= ",:CCTRI_MerchantAccountNumber"
                                If lineRet.CCTRI_AuthorizationCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AuthorizationCode", lineRet.CCTRI_AuthorizationCode)) : oraInsertField &= ",CCTRI_AuthorizationCode" : oraInsertParam &= ",:CCTRI_AuthorizationCode"
                                If lineRet.CCTRI_AVSStreet <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AVSStreet", lineRet.CCTRI_AVSStreet)) : oraInsertField &= ",CCTRI_AVSStreet" : oraInsertParam &= ",:CCTRI_AVSStreet"
                                If lineRet.CCTRI_AVSZip <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AVSZip", lineRet.CCTRI_AVSZip)) : oraInsertField &= ",CCTRI_AVSZip" : oraInsertParam &= ",:CCTRI_AVSZip"
                                If lineRet.CCTRI_CardSecurityCodeMatch <> "" Then .Parameters.Add(New OracleParameter("CCTRI_CardSecurityCodeMatch", lineRet.CCTRI_CardSecurityCodeMatch)) : oraInsertField &= ",CCTRI_CardSecurityCodeMatch" : oraInsertParam &= ",:CCTRI_CardSecurityCodeMatch"
                                If lineRet.CCTRI_ReconBatchID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ReconBatchID", lineRet.CCTRI_ReconBatchID)) : oraInsertField &= ",CCTRI_ReconBatchID" : oraInsertParam &= ",:CCTRI_ReconBatchID"
                                If lineRet.CCTRI_PaymentGroupingCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_PaymentGroupingCode", lineRet.CCTRI_PaymentGroupingCode)) : oraInsertField &= ",CCTRI_PaymentGroupingCode" : oraInsertParam &= ",:CCTRI_PaymentGroupingCode"
                                If lineRet.CCTRI_PaymentStatus <> "" Then .Parameters.Add(New OracleParameter("CCTRI_PaymentStatus", lineRet.CCTRI_PaymentStatus)) : oraInsertField &= ",CCTRI_PaymentStatus" : oraInsertParam &= ",:CCTRI_PaymentStatus"
                                ' The only line-level card field converted to DateTime.
                                If lineRet.CCTRI_TxnAuthorizationTime <> "" Then .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(lineRet.CCTRI_TxnAuthorizationTime))) : oraInsertField &= ",CCTRI_TxnAuthorizationTime" : oraInsertParam &= ",:CCTRI_TxnAuthorizationTime"
                                If lineRet.CCTRI_TxnAuthorizationStamp <> "" Then .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationStamp", lineRet.CCTRI_TxnAuthorizationStamp)) : oraInsertField &= ",CCTRI_TxnAuthorizationStamp" : oraInsertParam &= ",:CCTRI_TxnAuthorizationStamp"
                                If lineRet.CCTRI_ClientTransID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ClientTransID", lineRet.CCTRI_ClientTransID)) : oraInsertField &= ",CCTRI_ClientTransID" : oraInsertParam &= ",:CCTRI_ClientTransID"

                                ' Custom fields 1 to 15 on the line are appended in numeric order.
                                If lineRet.CustomField1 <> "" Then .Parameters.Add(New OracleParameter("CustomField1", lineRet.CustomField1)) : oraInsertField &= ",CustomField1" : oraInsertParam &= ",:CustomField1"
                                If lineRet.CustomField2 <> "" Then .Parameters.Add(New OracleParameter("CustomField2", lineRet.CustomField2)) : oraInsertField &= ",CustomField2" : oraInsertParam &= ",:CustomField2"
                                If lineRet.CustomField3 <> "" Then .Parameters.Add(New OracleParameter("CustomField3", lineRet.CustomField3)) : oraInsertField &= ",CustomField3" : oraInsertParam &= ",:CustomField3"
                                If lineRet.CustomField4 <> "" Then .Parameters.Add(New OracleParameter("CustomField4", lineRet.CustomField4)) : oraInsertField &= ",CustomField4" : oraInsertParam &= ",:CustomField4"
                                If lineRet.CustomField5 <> "" Then .Parameters.Add(New OracleParameter("CustomField5", lineRet.CustomField5)) : oraInsertField &= ",CustomField5" : oraInsertParam &= ",:CustomField5"
                                If lineRet.CustomField6 <> "" Then .Parameters.Add(New OracleParameter("CustomField6", lineRet.CustomField6)) : oraInsertField &= ",CustomField6" : oraInsertParam &= ",:CustomField6"
                                If lineRet.CustomField7 <> "" Then .Parameters.Add(New OracleParameter("CustomField7", lineRet.CustomField7)) : oraInsertField &= ",CustomField7" : oraInsertParam &= ",:CustomField7"
                                If lineRet.CustomField8 <> "" Then .Parameters.Add(New OracleParameter("CustomField8", lineRet.CustomField8)) : oraInsertField &= ",CustomField8" : oraInsertParam &= ",:CustomField8"
                                If lineRet.CustomField9 <> "" Then .Parameters.Add(New OracleParameter("CustomField9", lineRet.CustomField9)) : oraInsertField &= ",CustomField9" : oraInsertParam &= ",:CustomField9"
                                If lineRet.CustomField10 <> "" Then .Parameters.Add(New OracleParameter("CustomField10", lineRet.CustomField10)) : oraInsertField &= ",CustomField10" : oraInsertParam &= ",:CustomField10"
                                If lineRet.CustomField11 <> "" Then .Parameters.Add(New OracleParameter("CustomField11", lineRet.CustomField11)) : oraInsertField &= ",CustomField11" : oraInsertParam &= ",:CustomField11"
                                If lineRet.CustomField12 <> "" Then .Parameters.Add(New OracleParameter("CustomField12", lineRet.CustomField12)) : oraInsertField &= ",CustomField12" : oraInsertParam &= ",:CustomField12"
                                If lineRet.CustomField13 <> "" Then .Parameters.Add(New OracleParameter("CustomField13", lineRet.CustomField13)) : oraInsertField &= ",CustomField13" : oraInsertParam &= ",:CustomField13"
                                If lineRet.CustomField14 <> "" Then .Parameters.Add(New OracleParameter("CustomField14", lineRet.CustomField14)) : oraInsertField &= ",CustomField14" : oraInsertParam &= ",:CustomField14"
                                If lineRet.CustomField15 <> "" Then .Parameters.Add(New OracleParameter("CustomField15", lineRet.CustomField15)) : oraInsertField &= ",CustomField15" : oraInsertParam &= ",:CustomField15"

                                ' PARENT_IDKEY and GroupPARENT_IDKEY are copied as they stand on
                                ' the line object. This code neither sets nor checks them.
                                If lineRet.PARENT_IDKEY <> "" Then .Parameters.Add(New OracleParameter("PARENT_IDKEY", lineRet.PARENT_IDKEY)) : oraInsertField &= ",PARENT_IDKEY" : oraInsertParam &= ",:PARENT_IDKEY"
                                If lineRet.GroupPARENT_IDKEY <> "" Then .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", lineRet.GroupPARENT_IDKEY)) : oraInsertField &= ",GroupPARENT_IDKEY" : oraInsertParam &= ",:GroupPARENT_IDKEY"

                                ' A SeqNum of -1 leaves the column out. Any other value, including
                                ' 0, is bound as its decimal text, so 7 is sent as "7".
                                If lineRet.SeqNum <> -1 Then .Parameters.Add(New OracleParameter("SeqNum", lineRet.SeqNum.ToString)) : oraInsertField &= ",SeqNum" : oraInsertParam &= ",:SeqNum"

                                ' Example: a line with only TxnLineID, Amount and SeqNum 2 gives
                                ' INSERT INTO salesreceiptlineret ( TxnLineID,Amount,SeqNum )
                                ' VALUES ( :TxnLineID,:Amount,:SeqNum ).
                                oraInsertCmd &= oraInsertField.TrimStart(","c) & " ) VALUES ( " & oraInsertParam.TrimStart(","c) & " )"

                                ' The same connection the header pass used. It must still be open
                                ' at this point.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                ' Assigned after the join, so the command carries the finished
                                ' INSERT for this one line.
                                .CommandText = oraInsertCmd
                            End With

                            ' Each line is its own statement with no batching, so the number of
                            ' round trips equals the number of lines.
                            commandOracle.ExecuteNonQuery()
                            ' Disposed on success only. If the insert throws, the Catch disposes
                            ' it.
                            commandOracle.Dispose()
                        Next lineRet
                    Catch ex As Exception
                        ' The command disposed here may be one that never ran, if a parse failed
                        ' while it was being built.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' Logs the SQL of the line that threw. If the failure came before the
                        ' first line was built, the text is left over from the previous statement.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & receipt.TxnID & ". " & oraInsertCmd & " " & ex.Message, gMyName, False)
                        ' NewError receives the message only, without the SQL, which appears in
                        ' the glog entry just above.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This call is outside any Try, so an exception from it leaves OraclePopulate
                    ' and stops both remaining passes. The cancel check is not reached for
                    ' receipts without lines, so the delete still runs for them while gCancel is
                    ' set.
                    DeleteChildRecordFromDB("salesreceiptlineret", receipt.TxnID)
                End If
            Next receipt

            ' Second pass: groups. Each receipt's group rows are replaced, and each group's own
            ' line items are replaced after its group row is written.
            For Each receipt In _salesReceiptList
                ' Receipts without groups get only the group-row delete, which removes any stored
                ' group rows for their TxnID.
                If receipt.salesReceiptLineGroupRetList.Count > 0 Then
                    ' This Try covers one receipt's groups and all the lines inside them.
                    Try
                        ' Checked once per receipt that has groups. Groups of receipts already
                        ' handled in this pass stay written.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Leaving here ends the method. The remaining receipts keep the group
                            ' rows and grouped lines already stored.
                            Exit Sub
                        End If

                        ' Clears the receipt's group rows by TxnID. The lines inside each group
                        ' are cleared separately below, keyed by the group's TxnLineID.
                        DeleteChildRecordFromDB("salesreceiptlinegroupret", receipt.TxnID)

                        ' Raised once per receipt before its groups are written.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineGroupRet")

                        ' Declared inside the Try, so each receipt counts its groups from zero.
                        Dim TotalItems As Long = 0
                        ' Counts groups attempted, including one whose insert then fails.
                        Dim ProcessedItems As Long = 0
                        ' Progress counts groups only. The lines inside a group do not raise
                        ' RecordEvent.
                        TotalItems = receipt.salesReceiptLineGroupRetList.Count

                        ' Each group row is inserted before its lines, so the group is already in
                        ' the table when its lines are written.
                        For Each groupRet In receipt.salesReceiptLineGroupRetList
                            ' A receipt with 2 groups reports 1 of 2 and then 2 of 2, however many
                            ' lines each group holds.
                            ProcessedItems += 1
                            RaiseEvent RecordEvent(ProcessedItems, TotalItems)

                            ' Both lists are reset for every group.
                            oraInsertField = ""
                            oraInsertParam = ""
                            ' Each group row is its own INSERT statement.
                            oraInsertCmd = "INSERT INTO salesreceiptlinegroupret ( "

                            ' A new command per group, disposed after it runs.
                            commandOracle = New OracleCommand()
                            With commandOracle
                                ' The command is new, so the first parameter added below takes
                                ' position 1.
                                .Parameters.Clear()

                                ' Same pairing and leading-comma rule as the other inserts, with
                                ' TxnLineID opening the lists.
                                If groupRet.TxnLineID <> "" Then .Parameters.Add(New OracleParameter("TxnLineID", groupRet.TxnLineID)) : oraInsertField &= "TxnLineID" : oraInsertParam &= ":TxnLineID"
                                ' The item group reference pair is text, each half only when
                                ' non-empty.
                                If groupRet.ItemGroupRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", groupRet.ItemGroupRef_ListID)) : oraInsertField &= ",ItemGroupRef_ListID" : oraInsertParam &= ",:ItemGroupRef_ListID"
                                If groupRet.ItemGroupRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", groupRet.ItemGroupRef_FullName)) : oraInsertField &= ",ItemGroupRef_FullName" : oraInsertParam &= ",:ItemGroupRef_FullName"
                                ' Desc again maps to the Description column.
                                If groupRet.Desc <> "" Then .Parameters.Add(New OracleParameter("Description", groupRet.Desc)) : oraInsertField &= ",Description" : oraInsertParam &= ",:Description"
                                ' The group's Quantity uses the invariant decimal parse, like the
                                ' line quantity.
                                If groupRet.Quantity <> "" Then .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(groupRet.Quantity, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",Quantity" : oraInsertParam &= ",:Quantity"
                                ' UnitOfMeasure is text.
                                If groupRet.UnitOfMeasure <> "" Then .Parameters.Add(New OracleParameter("UnitOfMeasure", groupRet.UnitOfMeasure)) : oraInsertField &= ",UnitOfMeasure" : oraInsertParam &= ",:UnitOfMeasure"
                                ' The override unit-of-measure pair is text.
                                If groupRet.OverrideUOMSetRef_ListID <> "" Then .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", groupRet.OverrideUOMSetRef_ListID)) : oraInsertField &= ",OverrideUOMSetRef_ListID" : oraInsertParam &= ",:OverrideUOMSetRef_ListID"
                                If groupRet.OverrideUOMSetRef_FullName <> "" Then .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", groupRet.OverrideUOMSetRef_FullName)) : oraInsertField &= ",OverrideUOMSetRef_FullName" : oraInsertParam &= ",:OverrideUOMSetRef_FullName"
                                ' IsPrintItemsInGroup is passed as text, with no conversion.
                                If groupRet.IsPrintItemsInGroup <> "" Then .Parameters.Add(New OracleParameter("IsPrintItemsInGroup", groupRet.IsPrintItemsInGroup)) : oraInsertField &= ",IsPrintItemsInGroup" : oraInsertParam &= ",:IsPrintItemsInGroup"
                                ' The group's TotalAmount is converted to Decimal like the line
                                ' amounts.
                                If groupRet.TotalAmount <> "" Then .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(groupRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",TotalAmount" : oraInsertParam &= ",:TotalAmount"
                                ' ServiceDate is parsed under the current culture. A failure skips
                                ' this group and the rest of the receipt.
                                If groupRet.ServiceDate <> "" Then .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(groupRet.ServiceDate))) : oraInsertField &= ",ServiceDate" : oraInsertParam &= ",:ServiceDate"

                                ' The group's custom fields 1 to 15 are appended in order, each
                                ' skipped when empty.
                                If groupRet.CustomField1 <> "" Then .Parameters.Add(New OracleParameter("CustomField1", groupRet.CustomField1)) : oraInsertField &= ",CustomField1" : oraInsertParam &= ",:CustomField1"
                                If groupRet.CustomField2 <> "" Then .Parameters.Add(New OracleParameter("CustomField2", groupRet.CustomField2)) : oraInsertField &= ",CustomField2" : oraInsertParam &= ",:CustomField2"
                                If groupRet.CustomField3 <> "" Then .Parameters.Add(New OracleParameter("CustomField3", groupRet.CustomField3)) : oraInsertField &= ",CustomField3" : oraInsertParam &= ",:CustomField3"
                                If groupRet.CustomField4 <> "" Then .Parameters.Add(New OracleParameter("CustomField4", groupRet.CustomField4)) : oraInsertField &= ",CustomField4" : oraInsertParam &= ",:CustomField4"
                                If groupRet.CustomField5 <> "" Then .Parameters.Add(New OracleParameter("CustomField5", groupRet.CustomField5)) : oraInsertField &= ",CustomField5" : oraInsertParam &= ",:CustomField5"
                                If groupRet.CustomField6 <> "" Then .Parameters.Add(New OracleParameter("CustomField6", groupRet.CustomField6)) : oraInsertField &= ",CustomField6" : oraInsertParam &= ",:CustomField6"
                                If groupRet.CustomField7 <> "" Then .Parameters.Add(New OracleParameter("CustomField7", groupRet.CustomField7)) : oraInsertField &= ",CustomField7" : oraInsertParam &= ",:CustomField7"
                                If groupRet.CustomField8 <> "" Then .Parameters.Add(New OracleParameter("CustomField8", groupRet.CustomField8)) : oraInsertField &= ",CustomField8" : oraInsertParam &= ",:CustomField8"
                                If groupRet.CustomField9 <> "" Then .Parameters.Add(New OracleParameter("CustomField9", groupRet.CustomField9)) : oraInsertField &= ",CustomField9" : oraInsertParam &= ",:CustomField9"
                                If groupRet.CustomField10 <> "" Then .Parameters.Add(New OracleParameter("CustomField10", groupRet.CustomField10)) : oraInsertField &= ",CustomField10" : oraInsertParam &= ",:CustomField10"
                                If groupRet.CustomField11 <> "" Then .Parameters.Add(New OracleParameter("CustomField11", groupRet.CustomField11)) : oraInsertField &= ",CustomField11" : oraInsertParam &= ",:CustomField11"
                                If groupRet.CustomField12 <> "" Then .Parameters.Add(New OracleParameter("CustomField12", groupRet.CustomField12)) : oraInsertField &= ",CustomField12" : oraInsertParam &= ",:CustomField12"
                                If groupRet.CustomField13 <> "" Then .Parameters.Add(New OracleParameter("CustomField13", groupRet.CustomField13)) : oraInsertField &= ",CustomField13" : oraInsertParam &= ",:CustomField13"
                                If groupRet.CustomField14 <> "" Then .Parameters.Add(New OracleParameter("CustomField14", groupRet.CustomField14)) : oraInsertField &= ",CustomField14" : oraInsertParam &= ",:CustomField14"
                                If groupRet.CustomField15 <> "" Then .Parameters.Add(New OracleParameter("CustomField15", groupRet.CustomField15)) : oraInsertField &= ",CustomField15" : oraInsertParam &= ",:CustomField15"

                                ' The group's PARENT_IDKEY and GroupPARENT_IDKEY are copied as
                                ' they stand, like those on line items.
                                If groupRet.PARENT_IDKEY <> "" Then .Parameters.Add(New OracleParameter("PARENT_IDKEY", groupRet.PARENT_IDKEY)) : oraInsertField &= ",PARENT_IDKEY" : oraInsertParam &= ",:PARENT_IDKEY"
                                If groupRet.GroupPARENT_IDKEY <> "" Then .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", groupRet.GroupPARENT_IDKEY)) : oraInsertField &= ",GroupPARENT_IDKEY" : oraInsertParam &= ",:GroupPARENT_IDKEY"

                                ' Same -1 rule for SeqNum as on line items.
                                If groupRet.SeqNum <> -1 Then .Parameters.Add(New OracleParameter("SeqNum", groupRet.SeqNum.ToString)) : oraInsertField &= ",SeqNum" : oraInsertParam &= ",:SeqNum"

                                ' Example: a group with TxnLineID, TotalAmount and SeqNum filled
                                ' gives INSERT INTO salesreceiptlinegroupret (
                                ' TxnLineID,TotalAmount,SeqNum ) VALUES (
                                ' :TxnLineID,:TotalAmount,:SeqNum ).
                                oraInsertCmd &= oraInsertField.TrimStart(","c) & " ) VALUES ( " & oraInsertParam.TrimStart(","c) & " )"

                                ' The same connection as the other passes.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                ' Assigned after the join, so the command carries the finished
                                ' group INSERT.
                                .CommandText = oraInsertCmd
                            End With

                            ' If this insert throws, the Catch skips the rest of the receipt: this
                            ' group's lines and every later group of that receipt.
                            commandOracle.ExecuteNonQuery()
                            ' Disposed only on success. Reaching this line means the group row is
                            ' in the table before its lines are cleared and written.
                            commandOracle.Dispose()
                            ' Runs for every group, even one with an empty line list. It comes
                            ' after the group row is inserted and before its lines. The key is the
                            ' group's TxnLineID, not the receipt's TxnID.
                            DeleteChildRecordFromDB("salesreceiptlineret", groupRet.TxnLineID)

                            ' Lines inside a group use the same table and the same column mapping
                            ' as the plain lines in the first pass. A change to one mapping must
                            ' be made in both places.
                            For Each lineRet In groupRet.salesReceiptLineRetList
                                ' The grouped-line lists are reset for each line, separately from
                                ' the group's own lists.
                                oraInsertField = ""
                                oraInsertParam = ""
                                ' Each grouped line goes into salesreceiptlineret, the table the
                                ' first pass wrote plain lines to.
                                oraInsertCmd = "INSERT INTO salesreceiptlineret ( "

                                ' A new command per grouped line, disposed after it runs.
                                commandOracle = New OracleCommand()
                                With commandOracle
                                    ' The command is new, so the first parameter added below takes
                                    ' position 1.
                                    .Parameters.Clear()

                                    ' The column list here repeats the first-pass line insert,
                                    ' line for line.
                                    If lineRet.TxnLineID <> "" Then .Parameters.Add(New OracleParameter("TxnLineID", lineRet.TxnLineID)) : oraInsertField &= "TxnLineID" : oraInsertParam &= ":TxnLineID"
                                    ' The item reference pair is text.
                                    If lineRet.ItemRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ItemRef_ListID", lineRet.ItemRef_ListID)) : oraInsertField &= ",ItemRef_ListID" : oraInsertParam &= ",:ItemRef_ListID"
                                    If lineRet.ItemRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ItemRef_FullName", lineRet.ItemRef_FullName)) : oraInsertField &= ",ItemRef_FullName" : oraInsertParam &= ",:ItemRef_FullName"
                                    If lineRet.Desc <> "" Then .Parameters.Add(New OracleParameter("Description", lineRet.Desc)) : oraInsertField &= ",Description" : oraInsertParam &= ",:Description"
                                    ' Quantity is parsed with the invariant culture, so "2.5" is
                                    ' 2.5 on every machine.
                                    If lineRet.Quantity <> "" Then .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(lineRet.Quantity, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",Quantity" : oraInsertParam &= ",:Quantity"
                                    If lineRet.UnitOfMeasure <> "" Then .Parameters.Add(New OracleParameter("UnitOfMeasure", lineRet.UnitOfMeasure)) : oraInsertField &= ",UnitOfMeasure" : oraInsertParam &= ",:UnitOfMeasure"
                                    If lineRet.OverrideUOMSetRef_ListID <> "" Then .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", lineRet.OverrideUOMSetRef_ListID)) : oraInsertField &= ",OverrideUOMSetRef_ListID" : oraInsertParam &= ",:OverrideUOMSetRef_ListID"
                                    If lineRet.OverrideUOMSetRef_FullName <> "" Then .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", lineRet.OverrideUOMSetRef_FullName)) : oraInsertField &= ",OverrideUOMSetRef_FullName" : oraInsertParam &= ",:OverrideUOMSetRef_FullName"
                                    ' Rate and RatePercent are converted independently, each only
                                    ' when present.
                                    If lineRet.Rate <> "" Then .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(lineRet.Rate, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",Rate" : oraInsertParam &= ",:Rate"
                                    If lineRet.RatePercent <> "" Then .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(lineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",RatePercent" : oraInsertParam &= ",:RatePercent"
                                    If lineRet.ClassRef_ListID <> "" Then .Parameters.Add(New OracleParameter("ClassRef_ListID", lineRet.ClassRef_ListID)) : oraInsertField &= ",ClassRef_ListID" : oraInsertParam &= ",:ClassRef_ListID"
                                    If lineRet.ClassRef_FullName <> "" Then .Parameters.Add(New OracleParameter("ClassRef_FullName", lineRet.ClassRef_FullName)) : oraInsertField &= ",ClassRef_FullName" : oraInsertParam &= ",:ClassRef_FullName"
                                    ' Amount uses the invariant decimal parse, as in the first
                                    ' pass.
                                    If lineRet.Amount <> "" Then .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(lineRet.Amount, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",Amount" : oraInsertParam &= ",:Amount"
                                    If lineRet.TaxAmount <> "" Then .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(lineRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))) : oraInsertField &= ",TaxAmount" : oraInsertParam &= ",:TaxAmount"
                                    If lineRet.InvSiteRef_ListID <> "" Then .Parameters.Add(New OracleParameter("InvSiteRef_ListID", lineRet.InvSiteRef_ListID)) : oraInsertField &= ",InvSiteRef_ListID" : oraInsertParam &= ",:InvSiteRef_ListID"
                                    If lineRet.InvSiteRef_FullName <> "" Then .Parameters.Add(New OracleParameter("InvSiteRef_FullName", lineRet.InvSiteRef_FullName)) : oraInsertField &= ",InvSiteRef_FullName" : oraInsertParam &= ",:InvSiteRef_FullName"
                                    If lineRet.InvSiteLocRef_ListID <> "" Then .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", lineRet.InvSiteLocRef_ListID)) : oraInsertField &= ",InvSiteLocRef_ListID" : oraInsertParam &= ",:InvSiteLocRef_ListID"
                                    If lineRet.InvSiteLocRef_FullName <> "" Then .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", lineRet.InvSiteLocRef_FullName)) : oraInsertField &= ",InvSiteLocRef_FullName" : oraInsertParam &= ",:InvSiteLocRef_FullName"
                                    If lineRet.SerialNumber <> "" Then .Parameters.Add(New OracleParameter("SerialNumber", lineRet.SerialNumber)) : oraInsertField &= ",SerialNumber" : oraInsertParam &= ",:SerialNumber"
                                    If lineRet.LotNumber <> "" Then .Parameters.Add(New OracleParameter("LotNumber", lineRet.LotNumber)) : oraInsertField &= ",LotNumber" : oraInsertParam &= ",:LotNumber"
                                    ' ServiceDate uses the culture-dependent parse. A failure
                                    ' skips the remaining lines and groups of this receipt.
                                    If lineRet.ServiceDate <> "" Then .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(lineRet.ServiceDate))) : oraInsertField &= ",ServiceDate" : oraInsertParam &= ",:ServiceDate"
                                    If lineRet.SalesTaxCodeRef_ListID <> "" Then .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", lineRet.SalesTaxCodeRef_ListID)) : oraInsertField &= ",SalesTaxCodeRef_ListID" : oraInsertParam &= ",:SalesTaxCodeRef_ListID"
                                    If lineRet.SalesTaxCodeRef_FullName <> "" Then .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", lineRet.SalesTaxCodeRef_FullName)) : oraInsertField &= ",SalesTaxCodeRef_FullName" : oraInsertParam &= ",:SalesTaxCodeRef_FullName"
                                    ' Other1 and Other2 are free text.
                                    If lineRet.Other1 <> "" Then .Parameters.Add(New OracleParameter("Other1", lineRet.Other1)) : oraInsertField &= ",Other1" : oraInsertParam &= ",:Other1"
                                    If lineRet.Other2 <> "" Then .Parameters.Add(New OracleParameter("Other2", lineRet.Other2)) : oraInsertField &= ",Other2" : oraInsertParam &= ",:Other2"

                                    ' The CCTII_ fields on grouped lines are all text.
                                    If lineRet.CCTII_CreditCardNumber <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardNumber", lineRet.CCTII_CreditCardNumber)) : oraInsertField &= ",CCTII_CreditCardNumber" : oraInsertParam &= ",:CCTII_CreditCardNumber"
                                    If lineRet.CCTII_ExpirationMonth <> "" Then .Parameters.Add(New OracleParameter("CCTII_ExpirationMonth", lineRet.CCTII_ExpirationMonth)) : oraInsertField &= ",CCTII_ExpirationMonth" : oraInsertParam &= ",:CCTII_ExpirationMonth"
                                    If lineRet.CCTII_ExpirationYear <> "" Then .Parameters.Add(New OracleParameter("CCTII_ExpirationYear", lineRet.CCTII_ExpirationYear)) : oraInsertField &= ",CCTII_ExpirationYear" : oraInsertParam &= ",:CCTII_ExpirationYear"
                                    If lineRet.CCTII_NameOnCard <> "" Then .Parameters.Add(New OracleParameter("CCTII_NameOnCard", lineRet.CCTII_NameOnCard)) : oraInsertField &= ",CCTII_NameOnCard" : oraInsertParam &= ",:CCTII_NameOnCard"
                                    If lineRet.CCTII_CreditCardAddress <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardAddress", lineRet.CCTII_CreditCardAddress)) : oraInsertField &= ",CCTII_CreditCardAddress" : oraInsertParam &= ",:CCTII_CreditCardAddress"
                                    If lineRet.CCTII_CreditCardPostalCode <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardPostalCode", lineRet.CCTII_CreditCardPostalCode)) : oraInsertField &= ",CCTII_CreditCardPostalCode" : oraInsertParam &= ",:CCTII_CreditCardPostalCode"
                                    If lineRet.CCTII_CommercialCardCode <> "" Then .Parameters.Add(New OracleParameter("CCTII_CommercialCardCode", lineRet.CCTII_CommercialCardCode)) : oraInsertField &= ",CCTII_CommercialCardCode" : oraInsertParam &= ",:CCTII_CommercialCardCode"
                                    If lineRet.CCTII_TransactionMode <> "" Then .Parameters.Add(New OracleParameter("CCTII_TransactionMode", lineRet.CCTII_TransactionMode)) : oraInsertField &= ",CCTII_TransactionMode" : oraInsertParam &= ",:CCTII_TransactionMode"
                                    If lineRet.CCTII_CreditCardTxnType <> "" Then .Parameters.Add(New OracleParameter("CCTII_CreditCardTxnType", lineRet.CCTII_CreditCardTxnType)) : oraInsertField &= ",CCTII_CreditCardTxnType" : oraInsertParam &= ",:CCTII_CreditCardTxnType"

                                    ' The CCTRI_ fields on grouped lines are text except the
                                    ' authorization time.
                                    If lineRet.CCTRI_ResultCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ResultCode", lineRet.CCTRI_ResultCode)) : oraInsertField &= ",CCTRI_ResultCode" : oraInsertParam &= ",:CCTRI_ResultCode"
                                    If lineRet.CCTRI_ResultMessage <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ResultMessage", lineRet.CCTRI_ResultMessage)) : oraInsertField &= ",CCTRI_ResultMessage" : oraInsertParam &= ",:CCTRI_ResultMessage"
                                    If lineRet.CCTRI_CreditCardTransID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_CreditCardTransID", lineRet.CCTRI_CreditCardTransID)) : oraInsertField &= ",CCTRI_CreditCardTransID" : oraInsertParam &= ",:CCTRI_CreditCardTransID"
                                    If lineRet.CCTRI_MerchantAccountNumber <> "" Then .Parameters.Add(New OracleParameter("CCTRI_MerchantAccountNumber", lineRet.CCTRI_MerchantAccountNumber)) : oraInsertField &= ",CCTRI_MerchantAccountNumber" : oraInsertParam &= ",:CCTRI_MerchantAccountNumber"
                                    If lineRet.CCTRI_AuthorizationCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AuthorizationCode", lineRet.CCTRI_AuthorizationCode)) : oraInsertField &= ",CCTRI_AuthorizationCode" : oraInsertParam &= ",:CCTRI_AuthorizationCode"
                                    If lineRet.CCTRI_AVSStreet <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AVSStreet", lineRet.CCTRI_AVSStreet)) : oraInsertField &= ",CCTRI_AVSStreet" : oraInsertParam &= ",:CCTRI_AVSStreet"
                                    If lineRet.CCTRI_AVSZip <> "" Then .Parameters.Add(New OracleParameter("CCTRI_AVSZip", lineRet.CCTRI_AVSZip)) : oraInsertField &= ",CCTRI_AVSZip" : oraInsertParam &= ",:CCTRI_AVSZip"
                                    If lineRet.CCTRI_CardSecurityCodeMatch <> "" Then .Parameters.Add(New OracleParameter("CCTRI_CardSecurityCodeMatch", lineRet.CCTRI_CardSecurityCodeMatch)) : oraInsertField &= ",CCTRI_CardSecurityCodeMatch" : oraInsertParam &= ",:CCTRI_CardSecurityCodeMatch"
                                    If lineRet.CCTRI_ReconBatchID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ReconBatchID", lineRet.CCTRI_ReconBatchID)) : oraInsertField &= ",CCTRI_ReconBatchID" : oraInsertParam &= ",:CCTRI_ReconBatchID"
                                    If lineRet.CCTRI_PaymentGroupingCode <> "" Then .Parameters.Add(New OracleParameter("CCTRI_PaymentGroupingCode", lineRet.CCTRI_PaymentGroupingCode)) : oraInsertField &= ",CCTRI_PaymentGroupingCode" : oraInsertParam &= ",:CCTRI_PaymentGroupingCode"
                                    If lineRet.CCTRI_PaymentStatus <> "" Then .Parameters.Add(New OracleParameter("CCTRI_PaymentStatus", lineRet.CCTRI_PaymentStatus)) : oraInsertField &= ",CCTRI_PaymentStatus" : oraInsertParam &= ",:CCTRI_PaymentStatus"
                                    ' The only grouped-line card field parsed on the client.
                                    If lineRet.CCTRI_TxnAuthorizationTime <> "" Then .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(lineRet.CCTRI_TxnAuthorizationTime))) : oraInsertField &= ",CCTRI_TxnAuthorizationTime" : oraInsertParam &= ",:CCTRI_TxnAuthorizationTime"
                                    If lineRet.CCTRI_TxnAuthorizationStamp <> "" Then .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationStamp", lineRet.CCTRI_TxnAuthorizationStamp)) : oraInsertField &= ",CCTRI_TxnAuthorizationStamp" : oraInsertParam &= ",:CCTRI_TxnAuthorizationStamp"
                                    If lineRet.CCTRI_ClientTransID <> "" Then .Parameters.Add(New OracleParameter("CCTRI_ClientTransID", lineRet.CCTRI_ClientTransID)) : oraInsertField &= ",CCTRI_ClientTransID" : oraInsertParam &= ",:CCTRI_ClientTransID"

                                    ' Custom fields 1 to 15 on grouped lines, in numeric order.
                                    If lineRet.CustomField1 <> "" Then .Parameters.Add(New OracleParameter("CustomField1", lineRet.CustomField1)) : oraInsertField &= ",CustomField1" : oraInsertParam &= ",:CustomField1"
                                    If lineRet.CustomField2 <> "" Then .Parameters.Add(New OracleParameter("CustomField2", lineRet.CustomField2)) : oraInsertField &= ",CustomField2" : oraInsertParam &= ",:CustomField2"
                                    If lineRet.CustomField3 <> "" Then .Parameters.Add(New OracleParameter("CustomField3", lineRet.CustomField3)) : oraInsertField &= ",CustomField3" : oraInsertParam &= ",:CustomField3"
                                    If lineRet.CustomField4 <> "" Then .Parameters.Add(New OracleParameter("CustomField4", lineRet.CustomField4)) : oraInsertField &= ",CustomField4" : oraInsertParam &= ",:CustomField4"
                                    If lineRet.CustomField5 <> "" Then .Parameters.Add(New OracleParameter("CustomField5", lineRet.CustomField5)) : oraInsertField &= ",CustomField5" : oraInsertParam &= ",:CustomField5"
                                    If lineRet.CustomField6 <> "" Then .Parameters.Add(New OracleParameter("CustomField6", lineRet.CustomField6)) : oraInsertField &= ",CustomField6" : oraInsertParam &= ",:CustomField6"
                                    If lineRet.CustomField7 <> "" Then .Parameters.Add(New OracleParameter("CustomField7", lineRet.CustomField7)) : oraInsertField &= ",CustomField7" : oraInsertParam &= ",:CustomField7"
                                    If lineRet.CustomField8 <> "" Then .Parameters.Add(New OracleParameter("CustomField8", lineRet.CustomField8)) : oraInsertField &= ",CustomField8" : oraInsertParam &= ",:CustomField8"
                                    If lineRet.CustomField9 <> "" Then .Parameters.Add(New OracleParameter("CustomField9", lineRet.CustomField9)) : oraInsertField &= ",CustomField9" : oraInsertParam &= ",:CustomField9"
                                    If lineRet.CustomField10 <> "" Then .Parameters.Add(New OracleParameter("CustomField10", lineRet.CustomField10)) : oraInsertField &= ",CustomField10" : oraInsertParam &= ",:CustomField10"
                                    If lineRet.CustomField11 <> "" Then .Parameters.Add(New OracleParameter("CustomField11", lineRet.CustomField11)) : oraInsertField &= ",CustomField11" : oraInsertParam &= ",:CustomField11"
                                    If lineRet.CustomField12 <> "" Then .Parameters.Add(New OracleParameter("CustomField12", lineRet.CustomField12)) : oraInsertField &= ",CustomField12" : oraInsertParam &= ",:CustomField12"
                                    If lineRet.CustomField13 <> "" Then .Parameters.Add(New OracleParameter("CustomField13", lineRet.CustomField13)) : oraInsertField &= ",CustomField13" : oraInsertParam &= ",:CustomField13"
                                    If lineRet.CustomField14 <> "" Then .Parameters.Add(New OracleParameter("CustomField14", lineRet.CustomField14)) : oraInsertField &= ",CustomField14" : oraInsertParam &= ",:CustomField14"
                                    If lineRet.CustomField15 <> "" Then .Parameters.Add(New OracleParameter("CustomField15", lineRet.CustomField15)) : oraInsertField &= ",CustomField15" : oraInsertParam &= ",:CustomField15"

                                    ' PARENT_IDKEY and GroupPARENT_IDKEY are copied as they stand
                                    ' on the grouped line.
                                    If lineRet.PARENT_IDKEY <> "" Then .Parameters.Add(New OracleParameter("PARENT_IDKEY", lineRet.PARENT_IDKEY)) : oraInsertField &= ",PARENT_IDKEY" : oraInsertParam &= ",:PARENT_IDKEY"
                                    If lineRet.GroupPARENT_IDKEY <> "" Then .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", lineRet.GroupPARENT_IDKEY)) : oraInsertField &= ",GroupPARENT_IDKEY" : oraInsertParam &= ",:GroupPARENT_IDKEY"

                                    ' A SeqNum of -1 again leaves the column out.
                                    If lineRet.SeqNum <> -1 Then .Parameters.Add(New OracleParameter("SeqNum", lineRet.SeqNum.ToString)) : oraInsertField &= ",SeqNum" : oraInsertParam &= ",:SeqNum"

                                    ' The same join as the first-pass line insert. A grouped line
                                    ' with every field empty and a SeqNum of -1 yields empty
                                    ' lists, which Oracle rejects, ending this receipt's group
                                    ' work.
                                    oraInsertCmd &= oraInsertField.TrimStart(","c) & " ) VALUES ( " & oraInsertParam.TrimStart(","c) & " )"

                                    ' The same connection as all other statements in this method.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    ' Assigned after the join, so the command carries the finished
                                    ' INSERT for this grouped line.
                                    .CommandText = oraInsertCmd
                                End With

                                ' No RecordEvent is raised for grouped lines, so progress stays on
                                ' the current group count while they are written.
                                commandOracle.ExecuteNonQuery()
                                ' Disposed on success only. The Catch handles the failing case.
                                commandOracle.Dispose()
                            Next lineRet
                        Next groupRet
                    Catch ex As Exception
                        ' The command disposed here may be the group insert or a grouped-line
                        ' insert, whichever was assigned last.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' Same logging as the other passes. The failure skips the remaining groups
                        ' of this receipt only, and the next receipt is still processed.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & receipt.TxnID & ". " & oraInsertCmd & " " & ex.Message, gMyName, False)
                        ' As in the other passes, NewError gets the message without the SQL text.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This call is outside any Try, so an exception from it leaves the method and
                    ' the remaining receipts get no group handling. Receipts without groups reach
                    ' it without a cancel check.
                    DeleteChildRecordFromDB("salesreceiptlinegroupret", receipt.TxnID)
                End If
            Next receipt
        End If

    End Sub
End Class
