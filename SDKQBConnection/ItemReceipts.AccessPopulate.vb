Partial Public Class ItemReceipts

    ''' <summary>
    ''' Copies each receipt in the list into the itemreceipt table, replacing any existing row with
    ''' the same TxnID and inserting otherwise. If gSupportSubTablesPopulate is set, it then
    ''' rewrites the child tables: linked transactions, expense lines, item lines and item groups.
    ''' Last, it writes one row per receipt into the items index table. Each stage walks the whole
    ''' list again, so every header row is written before any child row.
    ''' </summary>
    Private Sub AccessPopulate(_itemReceipList As List(Of ItemReceipt))
        ' sdq holds the existence query. sd holds the statement being built and is shared by every
        ' stage below, so each catch logs the text of the statement that was in progress when it
        ' failed.
        Dim sdq As String = ""
        Dim sd As String = ""
        ' fields and values collect the column list and the matching placeholder list for each
        ' insert. Every insert clears both before it starts.
        Dim fields As String = ""
        Dim values As String = ""
        ' Holds the ExecuteScalar result as Object, so the "> 0" test below is evaluated
        ' late-bound. It starts at 0, which leads to the insert branch.
        Dim recCount As Object = 0
        ' Receipts whose header update or insert threw. Only the items index pass reads this list,
        ' so the child passes still run for such receipts. Contains compares by reference, because
        ' ItemReceipt does not override Equals.
        Dim failedReceipts As New List(Of ItemReceipt)

        ' Each receipt has its own Try, so one bad record is logged and skipped without stopping
        ' the rest of the list.
        For Each _mItemReceipt As ItemReceipt In _itemReceipList
            Try
                ' Cancel is checked before each receipt. Returning here also skips every child
                ' pass and the items index pass, so earlier receipts in the batch have header rows
                ' only.
                If gCancel Then
                    ' Listeners learn of the cancel through this event before the method returns.
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' The counter advances before the write is attempted, so a failed receipt still
                ' counts toward progress against gtotalRecord.
                gRecordSent += 1
                ' Cleared so that if this receipt fails before its SQL is built, the catch does
                ' not log the previous receipt's statement.
                sd = ""
                ' The same status text is raised for every receipt, followed by the running count
                ' against the batch total. Example: with gRecordSent at 4 before this receipt and
                ' gtotalRecord at 10, RecordEvent receives 5 and 10.
                RaiseEvent StatusEvent("Sending to database: ItemReceipt")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup only runs under these conditions. When it does not run,
                ' recCount is not reassigned here.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' A parameterised lookup. The TxnID value is bound as a parameter, not spliced
                    ' into the SQL text.
                    sdq = "SELECT COUNT(*) FROM itemreceipt " &
                        "WHERE TxnID = @TxnID"

                    ' COUNT(*) on TxnID gives 0 for a new receipt and a positive count for one
                    ' already stored.
                    commandAccess = New OleDb.OleDbCommand(sdq, oConnAccess)
                    ' AddWithValue takes the parameter type from the .NET String, so TxnID is
                    ' bound as text.
                    commandAccess.Parameters.AddWithValue("@TxnID", _mItemReceipt.TxnID)
                    ' ExecuteScalar returns the first column of the first row, which here is the
                    ' count, as a boxed value that is kept as Object in recCount.
                    recCount = commandAccess.ExecuteScalar()
                    ' commandAccess is not declared in this method, so it is shared state. Each
                    ' stage assigns a fresh command to it and disposes that command after use.
                    commandAccess.Dispose()
                End If

                ' Any existing row means update in place, so the row is never deleted and
                ' re-added.
                If recCount > 0 Then
                    ' Update
                    sd = "UPDATE itemreceipt Set "

                    'Execute the update
                    commandAccess = New OleDb.OleDbCommand()
                    ' OleDb binds parameters by position, not by name. Each AddWithValue must be
                    ' made in the same order its placeholder is appended to sd, or values land in
                    ' the wrong columns.
                    With commandAccess
                        .Parameters.Clear()

                        ' An empty source string leaves the column out of the SET list, so the
                        ' stored value is kept rather than blanked. TimeCreated is the one clause
                        ' written without a leading comma.
                        If Not _mItemReceipt.TimeCreated = "" Then
                            ' Convert.ToDateTime parses with the current culture. A string it
                            ' cannot parse throws into the catch below, and this receipt is
                            ' neither updated nor counted in gRowsUpdated.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_mItemReceipt.TimeCreated))
                            ' If TimeCreated is empty, the first clause written starts with a
                            ' comma. The Replace after the last clause removes that comma.
                            sd = sd & "TimeCreated=@TimeCreated"
                        End If
                        If Not _mItemReceipt.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_mItemReceipt.TimeModified))
                            ' TimeModified also goes through Convert.ToDateTime, so the same
                            ' culture rules and failure path as TimeCreated apply.
                            sd = sd & ",TimeModified=@TimeModified"
                        End If
                        If Not _mItemReceipt.EditSequence = "" Then
                            ' EditSequence is bound as text, exactly as read.
                            .Parameters.AddWithValue("@EditSequence", _mItemReceipt.EditSequence)
                            sd = sd & ",EditSequence=@EditSequence"
                        End If
                        If Not _mItemReceipt.TxnNumber = "" Then
                            ' Integer.Parse throws on non-numeric text or a value outside the
                            ' Int32 range. Either way the whole receipt goes to the catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_mItemReceipt.TxnNumber))
                            sd = sd & ",TxnNumber=@TxnNumber"
                        End If
                        If Not _mItemReceipt.VendorRef_ListID = "" Then
                            ' ListID and FullName of each reference are independent clauses.
                            ' Example: a receipt carrying only VendorRef_FullName updates that
                            ' column and keeps the stored VendorRef_ListID.
                            .Parameters.AddWithValue("@VendorRef_ListID", _mItemReceipt.VendorRef_ListID)
                            sd = sd & ",VendorRef_ListID=@VendorRef_ListID"
                        End If
                        If Not _mItemReceipt.VendorRef_FullName = "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", _mItemReceipt.VendorRef_FullName)
                            sd = sd & ",VendorRef_FullName=@VendorRef_FullName"
                        End If
                        If Not _mItemReceipt.APAccountRef_ListID = "" Then
                            ' The APAccountRef pair follows the same independent-clause rule as
                            ' the vendor pair.
                            .Parameters.AddWithValue("@APAccountRef_ListID", _mItemReceipt.APAccountRef_ListID)
                            sd = sd & ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If
                        If Not _mItemReceipt.APAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", _mItemReceipt.APAccountRef_FullName)
                            sd = sd & ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If
                        If Not _mItemReceipt.TxnDate = "" Then
                            ' TxnDate is parsed like the two time stamps, with the current
                            ' culture, and text that does not parse sends the receipt to the
                            ' catch.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_mItemReceipt.TxnDate))
                            sd = sd & ",TxnDate=@TxnDate"
                        End If
                        If Not _mItemReceipt.TotalAmount = "" Then
                            ' Convert.ToDecimal parses TotalAmount with the invariant culture, so
                            ' a dot is always the decimal mark. ExchangeRate and
                            ' TotalAmountInHomeCurrency below are parsed the same way.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_mItemReceipt.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sd = sd & ",TotalAmount=@TotalAmount"
                        End If
                        If Not _mItemReceipt.CurrencyRef_ListID = "" Then
                            ' The currency reference columns are text and pass through unchanged.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _mItemReceipt.CurrencyRef_ListID)
                            sd = sd & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If Not _mItemReceipt.CurrencyRef_FullName = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _mItemReceipt.CurrencyRef_FullName)
                            sd = sd & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If Not _mItemReceipt.LiabilityAccountRef_ListID = "" Then
                            ' Each part of the liability account pair is written only when it is
                            ' non-empty, like every other reference pair.
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", _mItemReceipt.LiabilityAccountRef_ListID)
                            sd = sd & ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"
                        End If
                        If Not _mItemReceipt.LiabilityAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", _mItemReceipt.LiabilityAccountRef_FullName)
                            sd = sd & ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"
                        End If
                        If Not _mItemReceipt.ExchangeRate = "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_mItemReceipt.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sd = sd & ",ExchangeRate=@ExchangeRate"
                        End If
                        If Not _mItemReceipt.TotalAmountInHomeCurrency = "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(_mItemReceipt.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sd = sd & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If Not _mItemReceipt.RefNumber = "" Then
                            ' RefNumber is bound as text. No numeric parsing is applied, even when
                            ' the text looks like a number.
                            .Parameters.AddWithValue("@RefNumber", _mItemReceipt.RefNumber)
                            sd = sd & ",RefNumber=@RefNumber"
                        End If
                        If Not _mItemReceipt.Memo = "" Then
                            ' Memo is a reserved word in Access SQL, so the column name needs
                            ' brackets. The parameter name is only a label, because OleDb matches
                            ' parameters by position.
                            .Parameters.AddWithValue("@FooMemo", _mItemReceipt.Memo)
                            sd = sd & ",[Memo]=@FooMemo"
                        End If
                        If Not _mItemReceipt.IsTaxIncluded = "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case. Any other text, such as "1", throws into the catch.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_mItemReceipt.IsTaxIncluded))
                            sd = sd & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If Not _mItemReceipt.SalesTaxCodeRef_ListID = "" Then
                            ' The sales tax code reference columns are text and pass through
                            ' unchanged.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _mItemReceipt.SalesTaxCodeRef_ListID)
                            sd = sd & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If Not _mItemReceipt.SalesTaxCodeRef_FullName = "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _mItemReceipt.SalesTaxCodeRef_FullName)
                            sd = sd & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If Not _mItemReceipt.CustomField1 = "" Then
                            ' Custom fields 1 to 15 are copied as text. Because an empty field
                            ' leaves out its clause, this update can set a custom column but
                            ' cannot blank one that is already stored.
                            .Parameters.AddWithValue("@CustomField1", _mItemReceipt.CustomField1)
                            sd = sd & ",CustomField1=@CustomField1"
                        End If
                        If Not _mItemReceipt.CustomField2 = "" Then
                            .Parameters.AddWithValue("@CustomField2", _mItemReceipt.CustomField2)
                            sd = sd & ",CustomField2=@CustomField2"
                        End If
                        If Not _mItemReceipt.CustomField3 = "" Then
                            .Parameters.AddWithValue("@CustomField3", _mItemReceipt.CustomField3)
                            sd = sd & ",CustomField3=@CustomField3"
                        End If
                        If Not _mItemReceipt.CustomField4 = "" Then
                            .Parameters.AddWithValue("@CustomField4", _mItemReceipt.CustomField4)
                            sd = sd & ",CustomField4=@CustomField4"
                        End If
                        If Not _mItemReceipt.CustomField5 = "" Then
                            .Parameters.AddWithValue("@CustomField5", _mItemReceipt.CustomField5)
                            sd = sd & ",CustomField5=@CustomField5"
                        End If
                        If Not _mItemReceipt.CustomField6 = "" Then
                            .Parameters.AddWithValue("@CustomField6", _mItemReceipt.CustomField6)
                            sd = sd & ",CustomField6=@CustomField6"
                        End If
                        If Not _mItemReceipt.CustomField7 = "" Then
                            .Parameters.AddWithValue("@CustomField7", _mItemReceipt.CustomField7)
                            sd = sd & ",CustomField7=@CustomField7"
                        End If
                        If Not _mItemReceipt.CustomField8 = "" Then
                            .Parameters.AddWithValue("@CustomField8", _mItemReceipt.CustomField8)
                            sd = sd & ",CustomField8=@CustomField8"
                        End If
                        If Not _mItemReceipt.CustomField9 = "" Then
                            .Parameters.AddWithValue("@CustomField9", _mItemReceipt.CustomField9)
                            sd = sd & ",CustomField9=@CustomField9"
                        End If
                        If Not _mItemReceipt.CustomField10 = "" Then
                            .Parameters.AddWithValue("@CustomField10", _mItemReceipt.CustomField10)
                            sd = sd & ",CustomField10=@CustomField10"
                        End If
                        If Not _mItemReceipt.CustomField11 = "" Then
                            .Parameters.AddWithValue("@CustomField11", _mItemReceipt.CustomField11)
                            sd = sd & ",CustomField11=@CustomField11"
                        End If
                        If Not _mItemReceipt.CustomField12 = "" Then
                            .Parameters.AddWithValue("@CustomField12", _mItemReceipt.CustomField12)
                            sd = sd & ",CustomField12=@CustomField12"
                        End If
                        If Not _mItemReceipt.CustomField13 = "" Then
                            .Parameters.AddWithValue("@CustomField13", _mItemReceipt.CustomField13)
                            sd = sd & ",CustomField13=@CustomField13"
                        End If
                        If Not _mItemReceipt.CustomField14 = "" Then
                            .Parameters.AddWithValue("@CustomField14", _mItemReceipt.CustomField14)
                            sd = sd & ",CustomField14=@CustomField14"
                        End If
                        If Not _mItemReceipt.CustomField15 = "" Then
                            .Parameters.AddWithValue("@CustomField15", _mItemReceipt.CustomField15)
                            ' CustomField15 is the last custom clause. ExternalGUID and then the
                            ' fixed LSData clause follow it.
                            sd = sd & ",CustomField15=@CustomField15"
                        End If
                        ' ExternalGUID comes after the custom fields here but before them in the
                        ' insert. Each statement builds its own parameter list alongside its own
                        ' SQL, so the two orders need not agree.
                        If Not _mItemReceipt.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _mItemReceipt.ExternalGUID)
                            sd = sd & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is written as an empty string on every update, whatever the
                        ' receipt holds. The insert branch does not set it.
                        .Parameters.AddWithValue("@LSData", "")
                        ' This clause is unconditional, so the SET list is never empty and the
                        ' statement still has a SET clause when every optional field is blank.
                        sd = sd & ",LSData=@LSData"
                        If Not _mItemReceipt.UserData = "" Then
                            ' UserData comes after LSData. Like the other optional fields, an
                            ' empty value keeps the stored column.
                            .Parameters.AddWithValue("@UserData", _mItemReceipt.UserData)
                            sd = sd & ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified set, sd reads "UPDATE
                        ' itemreceipt Set ,TimeModified=@TimeModified..." and becomes "UPDATE
                        ' itemreceipt Set TimeModified=@TimeModified...". When TimeCreated is set,
                        ' the pattern is absent and the text is unchanged.
                        sd = sd.Replace("UPDATE itemreceipt Set ,", "UPDATE itemreceipt Set ")
                        ' The TxnID parameter must be added last because its placeholder sits in
                        ' the trailing WHERE clause. Example: a receipt with only TimeCreated,
                        ' TxnDate and TxnID set gives "UPDATE itemreceipt Set
                        ' TimeCreated=@TimeCreated,TxnDate=@TxnDate,LSData=@LSData WHERE
                        ' TxnID=@TxnID". Its four parameters are added in that same order.
                        .Parameters.AddWithValue("@TxnID", If(_mItemReceipt.TxnID, ""))
                        sd = sd & " WHERE TxnID=@TxnID"

                        ' All commands share oConnAccess, which must already be open when this
                        ' method is called.
                        .Connection = oConnAccess
                        ' CommandType.Text sends sd as an SQL statement rather than as a table or
                        ' procedure name.
                        .CommandType = CommandType.Text
                        .CommandText = sd
                    End With

                    ' The returned row count is not read. gRowsUpdated rises whenever this call
                    ' returns without throwing.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' Counted only after ExecuteNonQuery returns, so failed updates are not
                    ' included.
                    gRowsUpdated += 1

                Else
                    'Insert
                    fields = ""
                    ' fields and values are built in step and must stay the same length. The n-th
                    ' column name pairs with the n-th placeholder and the n-th parameter added.
                    values = ""
                    ' The column list and the VALUES list are joined onto this prefix once every
                    ' field has been checked.
                    sd = "INSERT INTO itemreceipt ( "

                    ' A fresh command for the insert. It is bound to the shared connection only
                    ' after its text is complete.
                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID is the first column, so it is the one entry written without a
                        ' leading comma. Every later column prepends ",".
                        If Not _mItemReceipt.TxnID = "" Then
                            .Parameters.AddWithValue("@TxnID", _mItemReceipt.TxnID)
                            fields = fields & "TxnID"
                            values = values & "@TxnID"
                        End If
                        ' As in the update, an empty source string leaves the column out. On
                        ' insert the column then takes the table's default.
                        If Not _mItemReceipt.TimeCreated = "" Then
                            ' Dates are parsed with Convert.ToDateTime under the current culture.
                            ' Text that does not parse sends the receipt to the catch, and no row
                            ' is inserted.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_mItemReceipt.TimeCreated))
                            fields = fields & ",TimeCreated"
                            values = values & ",@TimeCreated"
                        End If
                        If Not _mItemReceipt.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_mItemReceipt.TimeModified))
                            fields = fields & ",TimeModified"
                            values = values & ",@TimeModified"
                        End If
                        If Not _mItemReceipt.EditSequence = "" Then
                            ' EditSequence is stored as text, exactly as read.
                            .Parameters.AddWithValue("@EditSequence", _mItemReceipt.EditSequence)
                            fields = fields & ",EditSequence"
                            values = values & ",@EditSequence"
                        End If
                        If Not _mItemReceipt.TxnNumber = "" Then
                            ' As in the update branch, TxnNumber must parse as an Int32, or the
                            ' whole insert is abandoned.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_mItemReceipt.TxnNumber))
                            fields = fields & ",TxnNumber"
                            values = values & ",@TxnNumber"
                        End If
                        If Not _mItemReceipt.VendorRef_ListID = "" Then
                            ' Each reference pair is two independent columns, and either can be
                            ' present without the other.
                            .Parameters.AddWithValue("@VendorRef_ListID", _mItemReceipt.VendorRef_ListID)
                            fields = fields & ",VendorRef_ListID"
                            values = values & ",@VendorRef_ListID"
                        End If
                        If Not _mItemReceipt.VendorRef_FullName = "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", _mItemReceipt.VendorRef_FullName)
                            fields = fields & ",VendorRef_FullName"
                            values = values & ",@VendorRef_FullName"
                        End If
                        If Not _mItemReceipt.APAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", _mItemReceipt.APAccountRef_ListID)
                            fields = fields & ",APAccountRef_ListID"
                            values = values & ",@APAccountRef_ListID"
                        End If
                        If Not _mItemReceipt.APAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", _mItemReceipt.APAccountRef_FullName)
                            fields = fields & ",APAccountRef_FullName"
                            values = values & ",@APAccountRef_FullName"
                        End If
                        If Not _mItemReceipt.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_mItemReceipt.TxnDate))
                            fields = fields & ",TxnDate"
                            values = values & ",@TxnDate"
                        End If
                        If Not _mItemReceipt.TotalAmount = "" Then
                            ' Amount columns are parsed with the invariant culture. Example:
                            ' "1234.50" binds as 1234.50 whatever the machine's culture.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_mItemReceipt.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            fields = fields & ",TotalAmount"
                            values = values & ",@TotalAmount"
                        End If
                        If Not _mItemReceipt.CurrencyRef_ListID = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _mItemReceipt.CurrencyRef_ListID)
                            fields = fields & ",CurrencyRef_ListID"
                            values = values & ",@CurrencyRef_ListID"
                        End If
                        If Not _mItemReceipt.CurrencyRef_FullName = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _mItemReceipt.CurrencyRef_FullName)
                            fields = fields & ",CurrencyRef_FullName"
                            values = values & ",@CurrencyRef_FullName"
                        End If
                        If Not _mItemReceipt.LiabilityAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", _mItemReceipt.LiabilityAccountRef_ListID)
                            fields = fields & ",LiabilityAccountRef_ListID"
                            values = values & ",@LiabilityAccountRef_ListID"
                        End If
                        If Not _mItemReceipt.LiabilityAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", _mItemReceipt.LiabilityAccountRef_FullName)
                            fields = fields & ",LiabilityAccountRef_FullName"
                            values = values & ",@LiabilityAccountRef_FullName"
                        End If
                        If Not _mItemReceipt.ExchangeRate = "" Then
                            ' ExchangeRate is stored whether or not multi-currency is on. That
                            ' preference is read only by the request builders in ItemReceipt.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_mItemReceipt.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            fields = fields & ",ExchangeRate"
                            values = values & ",@ExchangeRate"
                        End If
                        If Not _mItemReceipt.TotalAmountInHomeCurrency = "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(_mItemReceipt.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            fields = fields & ",TotalAmountInHomeCurrency"
                            values = values & ",@TotalAmountInHomeCurrency"
                        End If
                        If Not _mItemReceipt.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", _mItemReceipt.RefNumber)
                            fields = fields & ",RefNumber"
                            values = values & ",@RefNumber"
                        End If
                        ' Brackets are needed because Memo is reserved in Access SQL.
                        If Not _mItemReceipt.Memo = "" Then
                            .Parameters.AddWithValue("@FooMemo", _mItemReceipt.Memo)
                            fields = fields & ",[Memo]"
                            values = values & ",@FooMemo"
                        End If
                        If Not _mItemReceipt.IsTaxIncluded = "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_mItemReceipt.IsTaxIncluded))
                            fields = fields & ",IsTaxIncluded"
                            values = values & ",@IsTaxIncluded"
                        End If
                        If Not _mItemReceipt.SalesTaxCodeRef_ListID = "" Then
                            ' The sales tax code pair is copied as text, like the other
                            ' references.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _mItemReceipt.SalesTaxCodeRef_ListID)
                            fields = fields & ",SalesTaxCodeRef_ListID"
                            values = values & ",@SalesTaxCodeRef_ListID"
                        End If
                        If Not _mItemReceipt.SalesTaxCodeRef_FullName = "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _mItemReceipt.SalesTaxCodeRef_FullName)
                            fields = fields & ",SalesTaxCodeRef_FullName"
                            values = values & ",@SalesTaxCodeRef_FullName"
                        End If
                        If Not _mItemReceipt.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _mItemReceipt.ExternalGUID)
                            fields = fields & ",ExternalGUID"
                            values = values & ",@ExternalGUID"
                        End If
                        If Not _mItemReceipt.CustomField1 = "" Then
                            ' Custom fields are added in ascending number. Each one appends its
                            ' column, placeholder and parameter in the same step.
                            .Parameters.AddWithValue("@CustomField1", _mItemReceipt.CustomField1)
                            fields = fields & ",CustomField1"
                            values = values & ",@CustomField1"
                        End If
                        If Not _mItemReceipt.CustomField2 = "" Then
                            .Parameters.AddWithValue("@CustomField2", _mItemReceipt.CustomField2)
                            fields = fields & ",CustomField2"
                            values = values & ",@CustomField2"
                        End If
                        If Not _mItemReceipt.CustomField3 = "" Then
                            .Parameters.AddWithValue("@CustomField3", _mItemReceipt.CustomField3)
                            fields = fields & ",CustomField3"
                            values = values & ",@CustomField3"
                        End If
                        If Not _mItemReceipt.CustomField4 = "" Then
                            .Parameters.AddWithValue("@CustomField4", _mItemReceipt.CustomField4)
                            fields = fields & ",CustomField4"
                            values = values & ",@CustomField4"
                        End If
                        If Not _mItemReceipt.CustomField5 = "" Then
                            .Parameters.AddWithValue("@CustomField5", _mItemReceipt.CustomField5)
                            fields = fields & ",CustomField5"
                            values = values & ",@CustomField5"
                        End If
                        If Not _mItemReceipt.CustomField6 = "" Then
                            .Parameters.AddWithValue("@CustomField6", _mItemReceipt.CustomField6)
                            fields = fields & ",CustomField6"
                            values = values & ",@CustomField6"
                        End If
                        If Not _mItemReceipt.CustomField7 = "" Then
                            .Parameters.AddWithValue("@CustomField7", _mItemReceipt.CustomField7)
                            fields = fields & ",CustomField7"
                            values = values & ",@CustomField7"
                        End If
                        If Not _mItemReceipt.CustomField8 = "" Then
                            .Parameters.AddWithValue("@CustomField8", _mItemReceipt.CustomField8)
                            fields = fields & ",CustomField8"
                            values = values & ",@CustomField8"
                        End If
                        If Not _mItemReceipt.CustomField9 = "" Then
                            .Parameters.AddWithValue("@CustomField9", _mItemReceipt.CustomField9)
                            fields = fields & ",CustomField9"
                            values = values & ",@CustomField9"
                        End If
                        If Not _mItemReceipt.CustomField10 = "" Then
                            .Parameters.AddWithValue("@CustomField10", _mItemReceipt.CustomField10)
                            fields = fields & ",CustomField10"
                            values = values & ",@CustomField10"
                        End If
                        If Not _mItemReceipt.CustomField11 = "" Then
                            .Parameters.AddWithValue("@CustomField11", _mItemReceipt.CustomField11)
                            fields = fields & ",CustomField11"
                            values = values & ",@CustomField11"
                        End If
                        If Not _mItemReceipt.CustomField12 = "" Then
                            .Parameters.AddWithValue("@CustomField12", _mItemReceipt.CustomField12)
                            fields = fields & ",CustomField12"
                            values = values & ",@CustomField12"
                        End If
                        If Not _mItemReceipt.CustomField13 = "" Then
                            .Parameters.AddWithValue("@CustomField13", _mItemReceipt.CustomField13)
                            fields = fields & ",CustomField13"
                            values = values & ",@CustomField13"
                        End If
                        If Not _mItemReceipt.CustomField14 = "" Then
                            .Parameters.AddWithValue("@CustomField14", _mItemReceipt.CustomField14)
                            fields = fields & ",CustomField14"
                            values = values & ",@CustomField14"
                        End If
                        If Not _mItemReceipt.CustomField15 = "" Then
                            .Parameters.AddWithValue("@CustomField15", _mItemReceipt.CustomField15)
                            fields = fields & ",CustomField15"
                            values = values & ",@CustomField15"
                        End If
                        If Not _mItemReceipt.UserData = "" Then
                            ' UserData is the last optional column, so its placeholder is the last
                            ' one in the VALUES list.
                            .Parameters.AddWithValue("@UserData", _mItemReceipt.UserData)
                            fields = fields & ",UserData"
                            values = values & ",@UserData"
                        End If

                        ' Example: a receipt with only TxnID, TimeModified and TotalAmount set
                        ' gives "INSERT INTO itemreceipt ( TxnID,TimeModified,TotalAmount ) VALUES
                        ' ( @TxnID,@TimeModified,@TotalAmount )", with three parameters in that
                        ' order.
                        sd = sd & fields & " ) VALUES ( " & values & " )"

                        ' Bound to the shared oConnAccess, the same connection the lookup used.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sd
                    End With

                    ' If the database rejects the row, the exception skips the counter below and
                    ' the receipt is recorded as failed.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after the insert succeeds.
                    gRowsAdded += 1
                End If


            Catch ex As Exception
                ' Recorded first, so that the items index pass at the end skips this receipt.
                failedReceipts.Add(_mItemReceipt)
                ' commandAccess holds whichever command was assigned last, which may be this
                ' receipt's lookup command or its write command.
                If commandAccess IsNot Nothing Then
                    commandAccess.Dispose()
                End If
                ' The log line carries the TxnID, the SQL text built so far and the exception
                ' message, so the failing statement can be replayed. NewError records the failure
                ' separately under TableNameQB.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _mItemReceipt.TxnID & ". " & sd & " " & ex.Message, gMyName, False)
                ' The error record names the table by TableNameQB and passes an empty key, so the
                ' TxnID appears only in the log line above.
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try
        Next

        ' Child tables are rewritten only when this flag is set. The items index pass further down
        ' runs either way.
        If gSupportSubTablesPopulate Then
            'Lets do the LinkedTxn
            For Each _mItemReceipt As ItemReceipt In _itemReceipList
                ' A receipt with an empty linked-transaction list gets only the delete. Its rows
                ' stored in linkedtxnret are then removed and nothing is inserted.
                If _mItemReceipt.linkedTxnList.Count > 0 Then
                    ' One Try covers the delete and every insert for this receipt. A failure ends
                    ' this receipt's linked transactions, and the pass moves on to the next
                    ' receipt.
                    Try
                        ' Cancel is checked once per receipt in every child pass. Returning here
                        ' leaves the later child passes and the items index pass unrun.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' Existing child rows for this receipt are removed first and all lines
                        ' re-inserted. Running the same batch twice therefore does not duplicate
                        ' lines, and lines dropped at the source disappear.
                        DeleteChildRecordFromDB("linkedtxnret", _mItemReceipt.TxnID)
                        ' The status text is raised once for each receipt that has linked
                        ' transactions.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' Progress restarts for each receipt. Example: a receipt with 3 linked
                        ' transactions raises RecordEvent(1, 3), (2, 3), (3, 3).
                        Dim x As Long = 0
                        ' The total is this receipt's own count, not the batch total used for the
                        ' header rows.
                        Dim total As Long = _mItemReceipt.linkedTxnList.Count
                        For Each _mItemReceiptItem As LinkedTxn In _mItemReceipt.linkedTxnList
                            x += 1
                            RaiseEvent RecordEvent(x, total)
                            fields = ""
                            values = ""
                            sd = "INSERT INTO linkedtxnret ( "

                            ' A new command for each child row.
                            commandAccess = New OleDb.OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnID here is the linked transaction's own ID, not the
                                ' receipt's. It is the first column, with no leading comma.
                                If Not _mItemReceiptItem.TxnID = "" Then
                                    .Parameters.AddWithValue("@TxnID", _mItemReceiptItem.TxnID)
                                    fields = fields & "TxnID"
                                    values = values & "@TxnID"
                                End If
                                If Not _mItemReceiptItem.TxnType = "" Then
                                    ' TxnType, RefNumber and LinkType are text and pass through
                                    ' unchanged.
                                    .Parameters.AddWithValue("@TxnType", _mItemReceiptItem.TxnType)
                                    fields = fields & ",TxnType"
                                    values = values & ",@TxnType"
                                End If
                                If Not _mItemReceiptItem.TxnDate = "" Then
                                    ' The linked transaction's date is parsed with the current
                                    ' culture. Text that fails stops this receipt's
                                    ' linked-transaction inserts.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_mItemReceiptItem.TxnDate))
                                    fields = fields & ",TxnDate"
                                    values = values & ",@TxnDate"
                                End If
                                If Not _mItemReceiptItem.RefNumber = "" Then
                                    .Parameters.AddWithValue("@RefNumber", _mItemReceiptItem.RefNumber)
                                    fields = fields & ",RefNumber"
                                    values = values & ",@RefNumber"
                                End If
                                If Not _mItemReceiptItem.LinkType = "" Then
                                    .Parameters.AddWithValue("@LinkType", _mItemReceiptItem.LinkType)
                                    fields = fields & ",LinkType"
                                    values = values & ",@LinkType"
                                End If
                                If Not _mItemReceiptItem.Amount = "" Then
                                    ' Amount uses the invariant culture, so "12.5" binds as 12.5.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_mItemReceiptItem.Amount, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Amount"
                                    values = values & ",@Amount"
                                End If
                                ' PARENT_IDKEY is taken as set on the child object; nothing here
                                ' fills it in.
                                If Not _mItemReceiptItem.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _mItemReceiptItem.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means not set and leaves the column out.
                                ' Otherwise the number is bound as its string form.
                                If Not _mItemReceiptItem.SeqNum = -1 Then
                                    ' Example: SeqNum 2 is bound as the text "2" rather than as a
                                    ' number.
                                    .Parameters.AddWithValue("@SeqNum", _mItemReceiptItem.SeqNum.ToString)
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If

                                ' Same positional rule as the header: column, placeholder and
                                ' parameter order must match.
                                sd = sd & fields & " ) VALUES ( " & values & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sd
                            End With

                            ' A new command is created and disposed for every child row, so no
                            ' parameters carry over between rows.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                    Catch ex As Exception
                        ' The log line carries the receipt's TxnID and the last statement text.
                        ' Rows inserted before the failure stay, because the delete ran first and
                        ' no transaction is used.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _mItemReceipt.TxnID & ". " & sd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete runs outside the Try, so an exception it raises leaves
                    ' AccessPopulate.
                    DeleteChildRecordFromDB("linkedtxnret", _mItemReceipt.TxnID)
                End If
            Next

            'Lets do the ExpenseLineRet
            For Each _mItemReceipt As ItemReceipt In _itemReceipList
                ' Same shape as the linked-transaction pass. A receipt with lines gets the delete
                ' plus the inserts inside a Try, and a receipt with none gets only the delete.
                If _mItemReceipt.expenseLineRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' Same delete-then-insert rule as linked transactions, keyed by the
                        ' receipt's TxnID.
                        DeleteChildRecordFromDB("expenselineret", _mItemReceipt.TxnID)
                        ' Raised once for each receipt that has expense lines.
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                        Dim x As Long = 0
                        ' RecordEvent counts this receipt's expense lines from 1 up to total.
                        Dim total As Long = _mItemReceipt.expenseLineRetList.Count
                        For Each _mItemReceiptItem As ExpenseLineRet In _mItemReceipt.expenseLineRetList
                            x += 1
                            RaiseEvent RecordEvent(x, total)
                            fields = ""
                            values = ""
                            sd = "INSERT INTO expenselineret ( "

                            commandAccess = New OleDb.OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID is the first column, so it has no leading comma.
                                If Not _mItemReceiptItem.TxnLineID = "" Then
                                    .Parameters.AddWithValue("@TxnLineID", _mItemReceiptItem.TxnLineID)
                                    fields = fields & "TxnLineID"
                                    values = values & "@TxnLineID"
                                End If
                                If Not _mItemReceiptItem.AccountRef_ListID = "" Then
                                    ' The account reference parts are independent columns, like
                                    ' the header's reference pairs.
                                    .Parameters.AddWithValue("@AccountRef_ListID", _mItemReceiptItem.AccountRef_ListID)
                                    fields = fields & ",AccountRef_ListID"
                                    values = values & ",@AccountRef_ListID"
                                End If
                                If Not _mItemReceiptItem.AccountRef_FullName = "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", _mItemReceiptItem.AccountRef_FullName)
                                    fields = fields & ",AccountRef_FullName"
                                    values = values & ",@AccountRef_FullName"
                                End If
                                If Not _mItemReceiptItem.Amount = "" Then
                                    ' The line amount uses the invariant culture. Text that does
                                    ' not parse ends this receipt's expense-line inserts and keeps
                                    ' the lines already written.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_mItemReceiptItem.Amount, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Amount"
                                    values = values & ",@Amount"
                                End If
                                If Not _mItemReceiptItem.Memo = "" Then
                                    ' Memo needs brackets in Access SQL. The parameter name is not
                                    ' used for binding.
                                    .Parameters.AddWithValue("@FooMemo", _mItemReceiptItem.Memo)
                                    fields = fields & ",[Memo]"
                                    values = values & ",@FooMemo"
                                End If
                                If Not _mItemReceiptItem.CustomerRef_ListID = "" Then
                                    ' The customer, class, sales tax code and sales rep references
                                    ' are each a ListID and FullName pair, copied as text.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", _mItemReceiptItem.CustomerRef_ListID)
                                    fields = fields & ",CustomerRef_ListID"
                                    values = values & ",@CustomerRef_ListID"
                                End If
                                If Not _mItemReceiptItem.CustomerRef_FullName = "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", _mItemReceiptItem.CustomerRef_FullName)
                                    fields = fields & ",CustomerRef_FullName"
                                    values = values & ",@CustomerRef_FullName"
                                End If
                                If Not _mItemReceiptItem.ClassRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _mItemReceiptItem.ClassRef_ListID)
                                    fields = fields & ",ClassRef_ListID"
                                    values = values & ",@ClassRef_ListID"
                                End If
                                If Not _mItemReceiptItem.ClassRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _mItemReceiptItem.ClassRef_FullName)
                                    fields = fields & ",ClassRef_FullName"
                                    values = values & ",@ClassRef_FullName"
                                End If
                                If Not _mItemReceiptItem.SalesTaxCodeRef_ListID = "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _mItemReceiptItem.SalesTaxCodeRef_ListID)
                                    fields = fields & ",SalesTaxCodeRef_ListID"
                                    values = values & ",@SalesTaxCodeRef_ListID"
                                End If
                                If Not _mItemReceiptItem.SalesTaxCodeRef_FullName = "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _mItemReceiptItem.SalesTaxCodeRef_FullName)
                                    fields = fields & ",SalesTaxCodeRef_FullName"
                                    values = values & ",@SalesTaxCodeRef_FullName"
                                End If
                                If Not _mItemReceiptItem.BillableStatus = "" Then
                                    ' BillableStatus is copied as text, with no check on its
                                    ' value.
                                    .Parameters.AddWithValue("@BillableStatus", _mItemReceiptItem.BillableStatus)
                                    fields = fields & ",BillableStatus"
                                    values = values & ",@BillableStatus"
                                End If
                                If Not _mItemReceiptItem.SalesRepRef_ListID = "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", _mItemReceiptItem.SalesRepRef_ListID)
                                    fields = fields & ",SalesRepRef_ListID"
                                    values = values & ",@SalesRepRef_ListID"
                                End If
                                If Not _mItemReceiptItem.SalesRepRef_FullName = "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", _mItemReceiptItem.SalesRepRef_FullName)
                                    fields = fields & ",SalesRepRef_FullName"
                                    values = values & ",@SalesRepRef_FullName"
                                End If

                                If Not _mItemReceiptItem.CustomField1 = "" Then
                                    ' Line custom fields follow the header's rule, and empty ones
                                    ' are left out.
                                    .Parameters.AddWithValue("@CustomField1", _mItemReceiptItem.CustomField1)
                                    fields = fields & ",CustomField1"
                                    values = values & ",@CustomField1"
                                End If
                                If Not _mItemReceiptItem.CustomField2 = "" Then
                                    .Parameters.AddWithValue("@CustomField2", _mItemReceiptItem.CustomField2)
                                    fields = fields & ",CustomField2"
                                    values = values & ",@CustomField2"
                                End If
                                If Not _mItemReceiptItem.CustomField3 = "" Then
                                    .Parameters.AddWithValue("@CustomField3", _mItemReceiptItem.CustomField3)
                                    fields = fields & ",CustomField3"
                                    values = values & ",@CustomField3"
                                End If
                                If Not _mItemReceiptItem.CustomField4 = "" Then
                                    .Parameters.AddWithValue("@CustomField4", _mItemReceiptItem.CustomField4)
                                    fields = fields & ",CustomField4"
                                    values = values & ",@CustomField4"
                                End If
                                If Not _mItemReceiptItem.CustomField5 = "" Then
                                    .Parameters.AddWithValue("@CustomField5", _mItemReceiptItem.CustomField5)
                                    fields = fields & ",CustomField5"
                                    values = values & ",@CustomField5"
                                End If
                                If Not _mItemReceiptItem.CustomField6 = "" Then
                                    .Parameters.AddWithValue("@CustomField6", _mItemReceiptItem.CustomField6)
                                    fields = fields & ",CustomField6"
                                    values = values & ",@CustomField6"
                                End If
                                If Not _mItemReceiptItem.CustomField7 = "" Then
                                    .Parameters.AddWithValue("@CustomField7", _mItemReceiptItem.CustomField7)
                                    fields = fields & ",CustomField7"
                                    values = values & ",@CustomField7"
                                End If
                                If Not _mItemReceiptItem.CustomField8 = "" Then
                                    .Parameters.AddWithValue("@CustomField8", _mItemReceiptItem.CustomField8)
                                    fields = fields & ",CustomField8"
                                    values = values & ",@CustomField8"
                                End If
                                If Not _mItemReceiptItem.CustomField9 = "" Then
                                    .Parameters.AddWithValue("@CustomField9", _mItemReceiptItem.CustomField9)
                                    fields = fields & ",CustomField9"
                                    values = values & ",@CustomField9"
                                End If
                                If Not _mItemReceiptItem.CustomField10 = "" Then
                                    .Parameters.AddWithValue("@CustomField10", _mItemReceiptItem.CustomField10)
                                    fields = fields & ",CustomField10"
                                    values = values & ",@CustomField10"
                                End If
                                If Not _mItemReceiptItem.CustomField11 = "" Then
                                    .Parameters.AddWithValue("@CustomField11", _mItemReceiptItem.CustomField11)
                                    fields = fields & ",CustomField11"
                                    values = values & ",@CustomField11"
                                End If
                                If Not _mItemReceiptItem.CustomField12 = "" Then
                                    .Parameters.AddWithValue("@CustomField12", _mItemReceiptItem.CustomField12)
                                    fields = fields & ",CustomField12"
                                    values = values & ",@CustomField12"
                                End If
                                If Not _mItemReceiptItem.CustomField13 = "" Then
                                    .Parameters.AddWithValue("@CustomField13", _mItemReceiptItem.CustomField13)
                                    fields = fields & ",CustomField13"
                                    values = values & ",@CustomField13"
                                End If
                                If Not _mItemReceiptItem.CustomField14 = "" Then
                                    .Parameters.AddWithValue("@CustomField14", _mItemReceiptItem.CustomField14)
                                    fields = fields & ",CustomField14"
                                    values = values & ",@CustomField14"
                                End If
                                If Not _mItemReceiptItem.CustomField15 = "" Then
                                    .Parameters.AddWithValue("@CustomField15", _mItemReceiptItem.CustomField15)
                                    fields = fields & ",CustomField15"
                                    values = values & ",@CustomField15"
                                End If
                                If Not _mItemReceiptItem.PARENT_IDKEY = "" Then
                                    ' PARENT_IDKEY is written when the line carries it. The delete
                                    ' above is keyed by the receipt's TxnID, and this value is not
                                    ' compared with it here.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _mItemReceiptItem.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an unset sequence number, and the column is then
                                ' omitted.
                                If Not _mItemReceiptItem.SeqNum = -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _mItemReceiptItem.SeqNum.ToString)
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If


                                ' Joins the column and placeholder lists into one INSERT. Their
                                ' counts match the parameters added above.
                                sd = sd & fields & " ) VALUES ( " & values & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sd
                            End With

                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                    Catch ex As Exception
                        ' A failed expense line ends only this receipt's expense pass. The
                        ' item-line pass still runs for the receipt.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _mItemReceipt.TxnID & ". " & sd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' A delete-only branch, outside the Try like the one in the linked-transaction
                    ' pass.
                    DeleteChildRecordFromDB("expenselineret", _mItemReceipt.TxnID)
                End If
            Next

            'Lets do the ItemLineRet
            For Each _mItemReceipt As ItemReceipt In _itemReceipList
                ' Empty item-line lists get only the delete, which removes rows already stored.
                If _mItemReceipt.itemLineRetList.Count > 0 Then
                    ' One Try for each receipt, as in the earlier passes.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' Only item lines stored directly under the receipt are cleared here.
                        ' Lines inside item groups are cleared in the group pass below.
                        DeleteChildRecordFromDB("itemlineret", _mItemReceipt.TxnID)
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                        Dim x As Long = 0
                        ' Progress counts only receipt-level item lines. Lines nested in groups
                        ' are not included.
                        Dim total As Long = _mItemReceipt.itemLineRetList.Count
                        For Each _mItemReceiptItem As ItemLineRet In _mItemReceipt.itemLineRetList
                            x += 1
                            RaiseEvent RecordEvent(x, total)
                            fields = ""
                            values = ""
                            sd = "INSERT INTO itemlineret ( "

                            commandAccess = New OleDb.OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                If Not _mItemReceiptItem.TxnLineID = "" Then
                                    ' TxnLineID is the first column and the only one written
                                    ' without a comma.
                                    .Parameters.AddWithValue("@TxnLineID", _mItemReceiptItem.TxnLineID)
                                    fields = fields & "TxnLineID"
                                    values = values & "@TxnLineID"
                                End If
                                If Not _mItemReceiptItem.ItemRef_ListID = "" Then
                                    ' The item reference parts are independent columns.
                                    .Parameters.AddWithValue("@ItemRef_ListID", _mItemReceiptItem.ItemRef_ListID)
                                    fields = fields & ",ItemRef_ListID"
                                    values = values & ",@ItemRef_ListID"
                                End If
                                If Not _mItemReceiptItem.ItemRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _mItemReceiptItem.ItemRef_FullName)
                                    fields = fields & ",ItemRef_FullName"
                                    values = values & ",@ItemRef_FullName"
                                End If
                                If Not _mItemReceiptItem.SalesRepRef_ListID = "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", _mItemReceiptItem.SalesRepRef_ListID)
                                    fields = fields & ",SalesRepRef_ListID"
                                    values = values & ",@SalesRepRef_ListID"
                                End If
                                If Not _mItemReceiptItem.SalesRepRef_FullName = "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", _mItemReceiptItem.SalesRepRef_FullName)
                                    fields = fields & ",SalesRepRef_FullName"
                                    values = values & ",@SalesRepRef_FullName"
                                End If
                                If Not _mItemReceiptItem.InvSiteRef_ListID = "" Then
                                    ' The inventory site and site location references are each a
                                    ' ListID and FullName pair, copied as text.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", _mItemReceiptItem.InvSiteRef_ListID)
                                    fields = fields & ",InvSiteRef_ListID"
                                    values = values & ",@InvSiteRef_ListID"
                                End If
                                If Not _mItemReceiptItem.InvSiteRef_FullName = "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", _mItemReceiptItem.InvSiteRef_FullName)
                                    fields = fields & ",InvSiteRef_FullName"
                                    values = values & ",@InvSiteRef_FullName"
                                End If
                                If Not _mItemReceiptItem.InvSiteLocRef_ListID = "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", _mItemReceiptItem.InvSiteLocRef_ListID)
                                    fields = fields & ",InvSiteLocRef_ListID"
                                    values = values & ",@InvSiteLocRef_ListID"
                                End If
                                If Not _mItemReceiptItem.InvSiteLocRef_FullName = "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", _mItemReceiptItem.InvSiteLocRef_FullName)
                                    fields = fields & ",InvSiteLocRef_FullName"
                                    values = values & ",@InvSiteLocRef_FullName"
                                End If
                                If Not _mItemReceiptItem.SerialNumber = "" Then
                                    ' SerialNumber and LotNumber are text and pass through
                                    ' unchanged.
                                    .Parameters.AddWithValue("@SerialNumber", _mItemReceiptItem.SerialNumber)
                                    fields = fields & ",SerialNumber"
                                    values = values & ",@SerialNumber"
                                End If
                                If Not _mItemReceiptItem.LotNumber = "" Then
                                    .Parameters.AddWithValue("@LotNumber", _mItemReceiptItem.LotNumber)
                                    fields = fields & ",LotNumber"
                                    values = values & ",@LotNumber"
                                End If
                                If Not _mItemReceiptItem.Desc = "" Then
                                    ' Desc is a reserved word in Access SQL, so the column name is
                                    ' bracketed.
                                    .Parameters.AddWithValue("@FooDesc", _mItemReceiptItem.Desc)
                                    fields = fields & ",[Desc]"
                                    values = values & ",@FooDesc"
                                End If
                                If Not _mItemReceiptItem.Quantity = "" Then
                                    ' Quantity, Cost and Amount are parsed with Convert.ToDecimal.
                                    ' Text that does not parse ends this receipt's item-line pass.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_mItemReceiptItem.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Quantity"
                                    values = values & ",@Quantity"
                                End If
                                If Not _mItemReceiptItem.UnitOfMeasure = "" Then
                                    ' UnitOfMeasure is text, unlike the Quantity and Cost values
                                    ' on either side of it.
                                    .Parameters.AddWithValue("@UnitOfMeasure", _mItemReceiptItem.UnitOfMeasure)
                                    fields = fields & ",UnitOfMeasure"
                                    values = values & ",@UnitOfMeasure"
                                End If
                                If Not _mItemReceiptItem.Cost = "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(_mItemReceiptItem.Cost, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Cost"
                                    values = values & ",@Cost"
                                End If
                                If Not _mItemReceiptItem.Amount = "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_mItemReceiptItem.Amount, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Amount"
                                    values = values & ",@Amount"
                                End If
                                If Not _mItemReceiptItem.CustomerRef_ListID = "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", _mItemReceiptItem.CustomerRef_ListID)
                                    fields = fields & ",CustomerRef_ListID"
                                    values = values & ",@CustomerRef_ListID"
                                End If
                                If Not _mItemReceiptItem.CustomerRef_FullName = "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", _mItemReceiptItem.CustomerRef_FullName)
                                    fields = fields & ",CustomerRef_FullName"
                                    values = values & ",@CustomerRef_FullName"
                                End If
                                If Not _mItemReceiptItem.ClassRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _mItemReceiptItem.ClassRef_ListID)
                                    fields = fields & ",ClassRef_ListID"
                                    values = values & ",@ClassRef_ListID"
                                End If
                                If Not _mItemReceiptItem.ClassRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _mItemReceiptItem.ClassRef_FullName)
                                    fields = fields & ",ClassRef_FullName"
                                    values = values & ",@ClassRef_FullName"
                                End If
                                If Not _mItemReceiptItem.SalesTaxCodeRef_ListID = "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _mItemReceiptItem.SalesTaxCodeRef_ListID)
                                    fields = fields & ",SalesTaxCodeRef_ListID"
                                    values = values & ",@SalesTaxCodeRef_ListID"
                                End If
                                If Not _mItemReceiptItem.SalesTaxCodeRef_FullName = "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _mItemReceiptItem.SalesTaxCodeRef_FullName)
                                    fields = fields & ",SalesTaxCodeRef_FullName"
                                    values = values & ",@SalesTaxCodeRef_FullName"
                                End If
                                If Not _mItemReceiptItem.BillableStatus = "" Then
                                    .Parameters.AddWithValue("@BillableStatus", _mItemReceiptItem.BillableStatus)
                                    fields = fields & ",BillableStatus"
                                    values = values & ",@BillableStatus"
                                End If
                                If Not _mItemReceiptItem.LinkedTxnID = "" Then
                                    ' LinkedTxnID and LinkedTxnLineID are stored as text. Nothing
                                    ' here checks them against the linkedtxnret rows.
                                    .Parameters.AddWithValue("@LinkedTxnID", _mItemReceiptItem.LinkedTxnID)
                                    fields = fields & ",LinkedTxnID"
                                    values = values & ",@LinkedTxnID"
                                End If
                                If Not _mItemReceiptItem.LinkedTxnLineID = "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", _mItemReceiptItem.LinkedTxnLineID)
                                    fields = fields & ",LinkedTxnLineID"
                                    values = values & ",@LinkedTxnLineID"
                                End If
                                If Not _mItemReceiptItem.CustomField1 = "" Then
                                    ' Custom fields 1 to 15 are copied as text, in ascending
                                    ' order.
                                    .Parameters.AddWithValue("@CustomField1", _mItemReceiptItem.CustomField1)
                                    fields = fields & ",CustomField1"
                                    values = values & ",@CustomField1"
                                End If
                                If Not _mItemReceiptItem.CustomField2 = "" Then
                                    .Parameters.AddWithValue("@CustomField2", _mItemReceiptItem.CustomField2)
                                    fields = fields & ",CustomField2"
                                    values = values & ",@CustomField2"
                                End If
                                If Not _mItemReceiptItem.CustomField3 = "" Then
                                    .Parameters.AddWithValue("@CustomField3", _mItemReceiptItem.CustomField3)
                                    fields = fields & ",CustomField3"
                                    values = values & ",@CustomField3"
                                End If
                                If Not _mItemReceiptItem.CustomField4 = "" Then
                                    .Parameters.AddWithValue("@CustomField4", _mItemReceiptItem.CustomField4)
                                    fields = fields & ",CustomField4"
                                    values = values & ",@CustomField4"
                                End If
                                If Not _mItemReceiptItem.CustomField5 = "" Then
                                    .Parameters.AddWithValue("@CustomField5", _mItemReceiptItem.CustomField5)
                                    fields = fields & ",CustomField5"
                                    values = values & ",@CustomField5"
                                End If
                                If Not _mItemReceiptItem.CustomField6 = "" Then
                                    .Parameters.AddWithValue("@CustomField6", _mItemReceiptItem.CustomField6)
                                    fields = fields & ",CustomField6"
                                    values = values & ",@CustomField6"
                                End If
                                If Not _mItemReceiptItem.CustomField7 = "" Then
                                    .Parameters.AddWithValue("@CustomField7", _mItemReceiptItem.CustomField7)
                                    fields = fields & ",CustomField7"
                                    values = values & ",@CustomField7"
                                End If
                                If Not _mItemReceiptItem.CustomField8 = "" Then
                                    .Parameters.AddWithValue("@CustomField8", _mItemReceiptItem.CustomField8)
                                    fields = fields & ",CustomField8"
                                    values = values & ",@CustomField8"
                                End If
                                If Not _mItemReceiptItem.CustomField9 = "" Then
                                    .Parameters.AddWithValue("@CustomField9", _mItemReceiptItem.CustomField9)
                                    fields = fields & ",CustomField9"
                                    values = values & ",@CustomField9"
                                End If
                                If Not _mItemReceiptItem.CustomField10 = "" Then
                                    .Parameters.AddWithValue("@CustomField10", _mItemReceiptItem.CustomField10)
                                    fields = fields & ",CustomField10"
                                    values = values & ",@CustomField10"
                                End If
                                If Not _mItemReceiptItem.CustomField11 = "" Then
                                    .Parameters.AddWithValue("@CustomField11", _mItemReceiptItem.CustomField11)
                                    fields = fields & ",CustomField11"
                                    values = values & ",@CustomField11"
                                End If
                                If Not _mItemReceiptItem.CustomField12 = "" Then
                                    .Parameters.AddWithValue("@CustomField12", _mItemReceiptItem.CustomField12)
                                    fields = fields & ",CustomField12"
                                    values = values & ",@CustomField12"
                                End If
                                If Not _mItemReceiptItem.CustomField13 = "" Then
                                    .Parameters.AddWithValue("@CustomField13", _mItemReceiptItem.CustomField13)
                                    fields = fields & ",CustomField13"
                                    values = values & ",@CustomField13"
                                End If
                                If Not _mItemReceiptItem.CustomField14 = "" Then
                                    .Parameters.AddWithValue("@CustomField14", _mItemReceiptItem.CustomField14)
                                    fields = fields & ",CustomField14"
                                    values = values & ",@CustomField14"
                                End If
                                If Not _mItemReceiptItem.CustomField15 = "" Then
                                    .Parameters.AddWithValue("@CustomField15", _mItemReceiptItem.CustomField15)
                                    fields = fields & ",CustomField15"
                                    values = values & ",@CustomField15"
                                End If
                                If Not _mItemReceiptItem.PARENT_IDKEY = "" Then
                                    ' PARENT_IDKEY is copied as the line object holds it.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _mItemReceiptItem.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when the line object carries
                                ' it, which ties the row to an item group.
                                If Not _mItemReceiptItem.GroupPARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _mItemReceiptItem.GroupPARENT_IDKEY)
                                    fields = fields & ",GroupPARENT_IDKEY"
                                    values = values & ",@GroupPARENT_IDKEY"
                                End If
                                If Not _mItemReceiptItem.SeqNum = -1 Then
                                    ' Example: SeqNum 0 is written as "0". Only -1 is left out.
                                    .Parameters.AddWithValue("@SeqNum", _mItemReceiptItem.SeqNum.ToString)
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If

                                sd = sd & fields & " ) VALUES ( " & values & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sd
                            End With

                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                    Catch ex As Exception
                        ' The log line carries the receipt's TxnID. The group pass still runs for
                        ' this receipt.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _mItemReceipt.TxnID & ". " & sd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Runs outside the Try, like the other delete-only branches.
                    DeleteChildRecordFromDB("itemlineret", _mItemReceipt.TxnID)
                End If
            Next

            'Lets do the ItemGroupLineRet
            For Each _mItemReceipt As ItemReceipt In _itemReceipList
                ' A receipt with no item groups gets only the delete, so its stored group rows are
                ' removed.
                If _mItemReceipt.itemGroupLineRetList.Count > 0 Then
                    ' One Try covers the group rows and every nested line of this receipt.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' Clears this receipt's group rows before re-inserting them, keyed by the
                        ' receipt's TxnID.
                        DeleteChildRecordFromDB("itemgrouplineret", _mItemReceipt.TxnID)
                        ' Raised once for each receipt that has groups.
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                        Dim x As Long = 0
                        ' The total counts groups only.
                        Dim total As Long = _mItemReceipt.itemGroupLineRetList.Count
                        For Each _mItemReceiptItem As ItemGroupLineRet In _mItemReceipt.itemGroupLineRetList
                            x += 1
                            RaiseEvent RecordEvent(x, total)
                            fields = ""
                            values = ""
                            sd = "INSERT INTO itemgrouplineret ( "

                            commandAccess = New OleDb.OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                If Not _mItemReceiptItem.TxnLineID = "" Then
                                    ' The group's TxnLineID is written first. It is also the key
                                    ' used later to clear this group's nested lines.
                                    .Parameters.AddWithValue("@TxnLineID", _mItemReceiptItem.TxnLineID)
                                    fields = fields & "TxnLineID"
                                    values = values & "@TxnLineID"
                                End If
                                If Not _mItemReceiptItem.ItemRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _mItemReceiptItem.ItemRef_ListID)
                                    fields = fields & ",ItemRef_ListID"
                                    values = values & ",@ItemRef_ListID"
                                End If
                                If Not _mItemReceiptItem.ItemRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _mItemReceiptItem.ItemRef_FullName)
                                    fields = fields & ",ItemRef_FullName"
                                    values = values & ",@ItemRef_FullName"
                                End If
                                If Not _mItemReceiptItem.ItemGroupRef_ListID = "" Then
                                    ' ItemGroupRef is stored as its own pair, next to the ItemRef
                                    ' pair above.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", _mItemReceiptItem.ItemGroupRef_ListID)
                                    fields = fields & ",ItemGroupRef_ListID"
                                    values = values & ",@ItemGroupRef_ListID"
                                End If
                                If Not _mItemReceiptItem.ItemGroupRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", _mItemReceiptItem.ItemGroupRef_FullName)
                                    fields = fields & ",ItemGroupRef_FullName"
                                    values = values & ",@ItemGroupRef_FullName"
                                End If

                                ' Desc needs brackets as a reserved word.
                                If Not _mItemReceiptItem.Desc = "" Then
                                    .Parameters.AddWithValue("@FooDesc", _mItemReceiptItem.Desc)
                                    fields = fields & ",[Desc]"
                                    values = values & ",@FooDesc"
                                End If
                                If Not _mItemReceiptItem.Quantity = "" Then
                                    ' The group's Quantity and TotalAmount use the invariant
                                    ' culture.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_mItemReceiptItem.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Quantity"
                                    values = values & ",@Quantity"
                                End If
                                If Not _mItemReceiptItem.UnitOfMeasure = "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", _mItemReceiptItem.UnitOfMeasure)
                                    fields = fields & ",UnitOfMeasure"
                                    values = values & ",@UnitOfMeasure"
                                End If
                                If Not _mItemReceiptItem.TotalAmount = "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_mItemReceiptItem.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",TotalAmount"
                                    values = values & ",@TotalAmount"
                                End If
                                If Not _mItemReceiptItem.CustomField1 = "" Then
                                    ' Group custom fields are copied as text, in ascending order.
                                    .Parameters.AddWithValue("@CustomField1", _mItemReceiptItem.CustomField1)
                                    fields = fields & ",CustomField1"
                                    values = values & ",@CustomField1"
                                End If
                                If Not _mItemReceiptItem.CustomField2 = "" Then
                                    .Parameters.AddWithValue("@CustomField2", _mItemReceiptItem.CustomField2)
                                    fields = fields & ",CustomField2"
                                    values = values & ",@CustomField2"
                                End If
                                If Not _mItemReceiptItem.CustomField3 = "" Then
                                    .Parameters.AddWithValue("@CustomField3", _mItemReceiptItem.CustomField3)
                                    fields = fields & ",CustomField3"
                                    values = values & ",@CustomField3"
                                End If
                                If Not _mItemReceiptItem.CustomField4 = "" Then
                                    .Parameters.AddWithValue("@CustomField4", _mItemReceiptItem.CustomField4)
                                    fields = fields & ",CustomField4"
                                    values = values & ",@CustomField4"
                                End If
                                If Not _mItemReceiptItem.CustomField5 = "" Then
                                    .Parameters.AddWithValue("@CustomField5", _mItemReceiptItem.CustomField5)
                                    fields = fields & ",CustomField5"
                                    values = values & ",@CustomField5"
                                End If
                                If Not _mItemReceiptItem.CustomField6 = "" Then
                                    .Parameters.AddWithValue("@CustomField6", _mItemReceiptItem.CustomField6)
                                    fields = fields & ",CustomField6"
                                    values = values & ",@CustomField6"
                                End If
                                If Not _mItemReceiptItem.CustomField7 = "" Then
                                    .Parameters.AddWithValue("@CustomField7", _mItemReceiptItem.CustomField7)
                                    fields = fields & ",CustomField7"
                                    values = values & ",@CustomField7"
                                End If
                                If Not _mItemReceiptItem.CustomField8 = "" Then
                                    .Parameters.AddWithValue("@CustomField8", _mItemReceiptItem.CustomField8)
                                    fields = fields & ",CustomField8"
                                    values = values & ",@CustomField8"
                                End If
                                If Not _mItemReceiptItem.CustomField9 = "" Then
                                    .Parameters.AddWithValue("@CustomField9", _mItemReceiptItem.CustomField9)
                                    fields = fields & ",CustomField9"
                                    values = values & ",@CustomField9"
                                End If
                                If Not _mItemReceiptItem.CustomField10 = "" Then
                                    .Parameters.AddWithValue("@CustomField10", _mItemReceiptItem.CustomField10)
                                    fields = fields & ",CustomField10"
                                    values = values & ",@CustomField10"
                                End If
                                If Not _mItemReceiptItem.CustomField11 = "" Then
                                    .Parameters.AddWithValue("@CustomField11", _mItemReceiptItem.CustomField11)
                                    fields = fields & ",CustomField11"
                                    values = values & ",@CustomField11"
                                End If
                                If Not _mItemReceiptItem.CustomField12 = "" Then
                                    .Parameters.AddWithValue("@CustomField12", _mItemReceiptItem.CustomField12)
                                    fields = fields & ",CustomField12"
                                    values = values & ",@CustomField12"
                                End If
                                If Not _mItemReceiptItem.CustomField13 = "" Then
                                    .Parameters.AddWithValue("@CustomField13", _mItemReceiptItem.CustomField13)
                                    fields = fields & ",CustomField13"
                                    values = values & ",@CustomField13"
                                End If
                                If Not _mItemReceiptItem.CustomField14 = "" Then
                                    .Parameters.AddWithValue("@CustomField14", _mItemReceiptItem.CustomField14)
                                    fields = fields & ",CustomField14"
                                    values = values & ",@CustomField14"
                                End If
                                If Not _mItemReceiptItem.CustomField15 = "" Then
                                    .Parameters.AddWithValue("@CustomField15", _mItemReceiptItem.CustomField15)
                                    fields = fields & ",CustomField15"
                                    values = values & ",@CustomField15"
                                End If
                                If Not _mItemReceiptItem.PARENT_IDKEY = "" Then
                                    ' PARENT_IDKEY is copied from the group object as it is set.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _mItemReceiptItem.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                If Not _mItemReceiptItem.SeqNum = -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _mItemReceiptItem.SeqNum.ToString)
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If

                                sd = sd & fields & " ) VALUES ( " & values & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sd
                            End With

                            ' The group row is written before its nested item lines, so each group
                            ' is stored ahead of its own lines.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                            ' The nested item lines are cleared using the group's TxnLineID as the
                            ' key, not the receipt's TxnID. Each group's lines are replaced
                            ' independently of the receipt-level lines rewritten in the item-line
                            ' pass.
                            DeleteChildRecordFromDB("itemlineret", _mItemReceiptItem.TxnLineID)

                            ' Nested lines raise no RecordEvent. Progress in this pass advances
                            ' per group only.
                            For Each qbItemLineRet As ItemLineRet In _mItemReceiptItem.itemLineRetList
                                ' fields, values and sd are reset for each nested line, so nothing
                                ' from the group insert carries over.
                                fields = ""
                                values = ""
                                ' Nested lines go into the same itemlineret table as the
                                ' receipt-level lines.
                                sd = "INSERT INTO itemlineret ( "

                                ' A new command for each nested line.
                                commandAccess = New OleDb.OleDbCommand()
                                With commandAccess
                                    .Parameters.Clear()

                                    If Not qbItemLineRet.TxnLineID = "" Then
                                        ' The first column is the nested line's own TxnLineID, not
                                        ' the group's.
                                        .Parameters.AddWithValue("@TxnLineID", qbItemLineRet.TxnLineID)
                                        fields = fields & "TxnLineID"
                                        values = values & "@TxnLineID"
                                    End If
                                    If Not qbItemLineRet.ItemRef_ListID = "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", qbItemLineRet.ItemRef_ListID)
                                        fields = fields & ",ItemRef_ListID"
                                        values = values & ",@ItemRef_ListID"
                                    End If
                                    If Not qbItemLineRet.ItemRef_FullName = "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", qbItemLineRet.ItemRef_FullName)
                                        fields = fields & ",ItemRef_FullName"
                                        values = values & ",@ItemRef_FullName"
                                    End If
                                    If Not qbItemLineRet.SalesRepRef_ListID = "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", qbItemLineRet.SalesRepRef_ListID)
                                        fields = fields & ",SalesRepRef_ListID"
                                        values = values & ",@SalesRepRef_ListID"
                                    End If
                                    If Not qbItemLineRet.SalesRepRef_FullName = "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", qbItemLineRet.SalesRepRef_FullName)
                                        fields = fields & ",SalesRepRef_FullName"
                                        values = values & ",@SalesRepRef_FullName"
                                    End If
                                    If Not qbItemLineRet.InvSiteRef_ListID = "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", qbItemLineRet.InvSiteRef_ListID)
                                        fields = fields & ",InvSiteRef_ListID"
                                        values = values & ",@InvSiteRef_ListID"
                                    End If
                                    If Not qbItemLineRet.InvSiteRef_FullName = "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", qbItemLineRet.InvSiteRef_FullName)
                                        fields = fields & ",InvSiteRef_FullName"
                                        values = values & ",@InvSiteRef_FullName"
                                    End If
                                    If Not qbItemLineRet.InvSiteLocRef_ListID = "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", qbItemLineRet.InvSiteLocRef_ListID)
                                        fields = fields & ",InvSiteLocRef_ListID"
                                        values = values & ",@InvSiteLocRef_ListID"
                                    End If
                                    If Not qbItemLineRet.InvSiteLocRef_FullName = "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", qbItemLineRet.InvSiteLocRef_FullName)
                                        fields = fields & ",InvSiteLocRef_FullName"
                                        values = values & ",@InvSiteLocRef_FullName"
                                    End If
                                    If Not qbItemLineRet.SerialNumber = "" Then
                                        .Parameters.AddWithValue("@SerialNumber", qbItemLineRet.SerialNumber)
                                        fields = fields & ",SerialNumber"
                                        values = values & ",@SerialNumber"
                                    End If
                                    If Not qbItemLineRet.LotNumber = "" Then
                                        .Parameters.AddWithValue("@LotNumber", qbItemLineRet.LotNumber)
                                        fields = fields & ",LotNumber"
                                        values = values & ",@LotNumber"
                                    End If
                                    ' Desc needs brackets as a reserved word.
                                    If Not qbItemLineRet.Desc = "" Then
                                        .Parameters.AddWithValue("@FooDesc", qbItemLineRet.Desc)
                                        fields = fields & ",[Desc]"
                                        values = values & ",@FooDesc"
                                    End If
                                    If Not qbItemLineRet.Quantity = "" Then
                                        ' Quantity, Cost and Amount use the invariant culture, as
                                        ' for receipt-level lines.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(qbItemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        fields = fields & ",Quantity"
                                        values = values & ",@Quantity"
                                    End If
                                    If Not qbItemLineRet.UnitOfMeasure = "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", qbItemLineRet.UnitOfMeasure)
                                        fields = fields & ",UnitOfMeasure"
                                        values = values & ",@UnitOfMeasure"
                                    End If
                                    If Not qbItemLineRet.Cost = "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(qbItemLineRet.Cost, Globalization.CultureInfo.InvariantCulture))
                                        fields = fields & ",Cost"
                                        values = values & ",@Cost"
                                    End If
                                    If Not qbItemLineRet.Amount = "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qbItemLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        fields = fields & ",Amount"
                                        values = values & ",@Amount"
                                    End If
                                    If Not qbItemLineRet.CustomerRef_ListID = "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", qbItemLineRet.CustomerRef_ListID)
                                        fields = fields & ",CustomerRef_ListID"
                                        values = values & ",@CustomerRef_ListID"
                                    End If
                                    If Not qbItemLineRet.CustomerRef_FullName = "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", qbItemLineRet.CustomerRef_FullName)
                                        fields = fields & ",CustomerRef_FullName"
                                        values = values & ",@CustomerRef_FullName"
                                    End If
                                    If Not qbItemLineRet.ClassRef_ListID = "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", qbItemLineRet.ClassRef_ListID)
                                        fields = fields & ",ClassRef_ListID"
                                        values = values & ",@ClassRef_ListID"
                                    End If
                                    If Not qbItemLineRet.ClassRef_FullName = "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", qbItemLineRet.ClassRef_FullName)
                                        fields = fields & ",ClassRef_FullName"
                                        values = values & ",@ClassRef_FullName"
                                    End If
                                    If Not qbItemLineRet.SalesTaxCodeRef_ListID = "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", qbItemLineRet.SalesTaxCodeRef_ListID)
                                        fields = fields & ",SalesTaxCodeRef_ListID"
                                        values = values & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If Not qbItemLineRet.SalesTaxCodeRef_FullName = "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", qbItemLineRet.SalesTaxCodeRef_FullName)
                                        fields = fields & ",SalesTaxCodeRef_FullName"
                                        values = values & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If Not qbItemLineRet.BillableStatus = "" Then
                                        .Parameters.AddWithValue("@BillableStatus", qbItemLineRet.BillableStatus)
                                        fields = fields & ",BillableStatus"
                                        values = values & ",@BillableStatus"
                                    End If
                                    If Not qbItemLineRet.LinkedTxnID = "" Then
                                        ' The linked-transaction fields of a nested line are
                                        ' copied as text.
                                        .Parameters.AddWithValue("@LinkedTxnID", qbItemLineRet.LinkedTxnID)
                                        fields = fields & ",LinkedTxnID"
                                        values = values & ",@LinkedTxnID"
                                    End If
                                    If Not qbItemLineRet.LinkedTxnLineID = "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", qbItemLineRet.LinkedTxnLineID)
                                        fields = fields & ",LinkedTxnLineID"
                                        values = values & ",@LinkedTxnLineID"
                                    End If
                                    If Not qbItemLineRet.CustomField1 = "" Then
                                        .Parameters.AddWithValue("@CustomField1", qbItemLineRet.CustomField1)
                                        fields = fields & ",CustomField1"
                                        values = values & ",@CustomField1"
                                    End If
                                    If Not qbItemLineRet.CustomField2 = "" Then
                                        .Parameters.AddWithValue("@CustomField2", qbItemLineRet.CustomField2)
                                        fields = fields & ",CustomField2"
                                        values = values & ",@CustomField2"
                                    End If
                                    If Not qbItemLineRet.CustomField3 = "" Then
                                        .Parameters.AddWithValue("@CustomField3", qbItemLineRet.CustomField3)
                                        fields = fields & ",CustomField3"
                                        values = values & ",@CustomField3"
                                    End If
                                    If Not qbItemLineRet.CustomField4 = "" Then
                                        .Parameters.AddWithValue("@CustomField4", qbItemLineRet.CustomField4)
                                        fields = fields & ",CustomField4"
                                        values = values & ",@CustomField4"
                                    End If
                                    If Not qbItemLineRet.CustomField5 = "" Then
                                        .Parameters.AddWithValue("@CustomField5", qbItemLineRet.CustomField5)
                                        fields = fields & ",CustomField5"
                                        values = values & ",@CustomField5"
                                    End If
                                    If Not qbItemLineRet.CustomField6 = "" Then
                                        .Parameters.AddWithValue("@CustomField6", qbItemLineRet.CustomField6)
                                        fields = fields & ",CustomField6"
                                        values = values & ",@CustomField6"
                                    End If
                                    If Not qbItemLineRet.CustomField7 = "" Then
                                        .Parameters.AddWithValue("@CustomField7", qbItemLineRet.CustomField7)
                                        fields = fields & ",CustomField7"
                                        values = values & ",@CustomField7"
                                    End If
                                    If Not qbItemLineRet.CustomField8 = "" Then
                                        .Parameters.AddWithValue("@CustomField8", qbItemLineRet.CustomField8)
                                        fields = fields & ",CustomField8"
                                        values = values & ",@CustomField8"
                                    End If
                                    If Not qbItemLineRet.CustomField9 = "" Then
                                        .Parameters.AddWithValue("@CustomField9", qbItemLineRet.CustomField9)
                                        fields = fields & ",CustomField9"
                                        values = values & ",@CustomField9"
                                    End If
                                    If Not qbItemLineRet.CustomField10 = "" Then
                                        .Parameters.AddWithValue("@CustomField10", qbItemLineRet.CustomField10)
                                        fields = fields & ",CustomField10"
                                        values = values & ",@CustomField10"
                                    End If
                                    If Not qbItemLineRet.CustomField11 = "" Then
                                        .Parameters.AddWithValue("@CustomField11", qbItemLineRet.CustomField11)
                                        fields = fields & ",CustomField11"
                                        values = values & ",@CustomField11"
                                    End If
                                    If Not qbItemLineRet.CustomField12 = "" Then
                                        .Parameters.AddWithValue("@CustomField12", qbItemLineRet.CustomField12)
                                        fields = fields & ",CustomField12"
                                        values = values & ",@CustomField12"
                                    End If
                                    If Not qbItemLineRet.CustomField13 = "" Then
                                        .Parameters.AddWithValue("@CustomField13", qbItemLineRet.CustomField13)
                                        fields = fields & ",CustomField13"
                                        values = values & ",@CustomField13"
                                    End If
                                    If Not qbItemLineRet.CustomField14 = "" Then
                                        .Parameters.AddWithValue("@CustomField14", qbItemLineRet.CustomField14)
                                        fields = fields & ",CustomField14"
                                        values = values & ",@CustomField14"
                                    End If
                                    If Not qbItemLineRet.CustomField15 = "" Then
                                        .Parameters.AddWithValue("@CustomField15", qbItemLineRet.CustomField15)
                                        fields = fields & ",CustomField15"
                                        values = values & ",@CustomField15"
                                    End If
                                    If Not qbItemLineRet.PARENT_IDKEY = "" Then
                                        ' PARENT_IDKEY and GroupPARENT_IDKEY are copied as the
                                        ' nested line holds them. This loop does not set them from
                                        ' the group.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", qbItemLineRet.PARENT_IDKEY)
                                        fields = fields & ",PARENT_IDKEY"
                                        values = values & ",@PARENT_IDKEY"
                                    End If
                                    If Not qbItemLineRet.GroupPARENT_IDKEY = "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", qbItemLineRet.GroupPARENT_IDKEY)
                                        fields = fields & ",GroupPARENT_IDKEY"
                                        values = values & ",@GroupPARENT_IDKEY"
                                    End If
                                    If Not qbItemLineRet.SeqNum = -1 Then
                                        .Parameters.AddWithValue("@SeqNum", qbItemLineRet.SeqNum.ToString)
                                        fields = fields & ",SeqNum"
                                        values = values & ",@SeqNum"
                                    End If

                                    ' Built the same way as the receipt-level item lines and
                                    ' written to the same itemlineret table.
                                    sd = sd & fields & " ) VALUES ( " & values & " )"

                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sd
                                End With

                                ' A failure here keeps the group row and the earlier nested lines,
                                ' and skips the rest of this receipt's groups.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()
                            Next
                        Next
                    Catch ex As Exception
                        ' One catch covers a receipt's groups and all their nested lines. A
                        ' failure ends both for that receipt, and rows already inserted stay.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _mItemReceipt.TxnID & ". " & sd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Runs outside the Try, like the other delete-only branches.
                    DeleteChildRecordFromDB("itemgrouplineret", _mItemReceipt.TxnID)
                End If
            Next
        End If

        'Lets do the Item table
        For Each _mItemReceipt As ItemReceipt In _itemReceipList
            ' The index pass runs whether or not child tables were populated. It skips a receipt
            ' whose header write failed above.
            If failedReceipts.Contains(_mItemReceipt) Then Continue For
            ' Each receipt has its own Try, so an index failure affects only that receipt.
            Try
                ' The status event is raised before the cancel check, so a cancel still reports
                ' this stage once.
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' Any existing index row for this TxnID is removed first, so repeated runs leave
                ' one row per receipt.
                DeleteListRecordFromDB("items", _mItemReceipt.TxnID, False)
                ' The buffers are reset for each receipt's index row.
                fields = ""
                values = ""
                sd = "INSERT INTO items ( "

                commandAccess = New OleDb.OleDbCommand()
                With commandAccess
                    .Parameters.Clear()

                    If Not _mItemReceipt.TxnID = "" Then
                        ' The index table's ListID column holds the receipt's TxnID.
                        .Parameters.AddWithValue("@ListID", _mItemReceipt.TxnID)
                        fields = fields & "ListID"
                        values = values & "@ListID"
                    End If
                    ' TableName is always written. It tags the row with this class's database
                    ' table name.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    ' TableNameDB is a member of this class and is bound as a parameter, like the
                    ' other values.
                    fields = fields & ",TableName"
                    values = values & ",@TableName"
                    ' ExternalGUID is copied to the index only when it is set.
                    If Not _mItemReceipt.ExternalGUID = "" Then
                        .Parameters.AddWithValue("@ExternalGUID", _mItemReceipt.ExternalGUID)
                        fields = fields & ",ExternalGUID"
                        values = values & ",@ExternalGUID"
                    End If


                    ' Example: a receipt with TxnID and ExternalGUID gives "INSERT INTO items (
                    ' ListID,TableName,ExternalGUID ) VALUES ( @ListID,@TableName,@ExternalGUID
                    ' )".
                    sd = sd & fields & " ) VALUES ( " & values & " )"

                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sd
                End With

                ' No count is kept for index rows. gRowsAdded and gRowsUpdated reflect header
                ' writes only.
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()

            Catch ex As Exception
                ' Index failures are logged per receipt and the loop continues with the next one.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _mItemReceipt.TxnID & ". " & sd & " " & ex.Message, gMyName, False)
                ' The error record uses TableNameQB and an empty key, as the header catch does.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

End Class
