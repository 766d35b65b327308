Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports QBFC16Lib
Imports SDKDatabase
Imports System.Globalization

Partial Public Class CreditMemos
#Region "Process Response"
	''' <summary>
	''' Writes a batch of credit memos to MySQL in four passes over the same list. The first pass
	''' updates or inserts each header row by TxnID; the next three replace linked transactions,
	''' line items and line groups per memo. All headers are written before any child row. Every
	''' statement runs on oConnMySQL, which must already be open, or each execute throws and every
	''' memo is logged as a failure. A cancel request ends the whole method at the next check,
	''' leaving the later passes unrun and everything written so far in place. One memo's child
	''' rows of one pass (the delete and the inserts) run in one database transaction.
	''' </summary>
	Private Sub MySQLServerPopulate(_creditMemoList As List(Of CreditMemo))
		Dim sSQL As String = ""
		Dim sSQLBuild As String = ""
		' sValueBuild gathers the @placeholders of an INSERT, and sValueInsert, declared next,
		' gathers the matching column names. Both stay empty in the UPDATE branch, which writes
		' its SET clauses straight into sSQLBuild. sSQLBuild is shared by all four passes and is
		' what each Catch writes to the log. The log therefore shows the statement built last,
		' even if that statement never reached the server.
		Dim sValueBuild As String = ""
		Dim sValueInsert As String = ""
		' Declared as Object because ExecuteScalar returns Object, and MySQL hands COUNT(*) back
		' as a 64-bit integer. The "count > 0" test below compares that boxed value late-bound.
		' Starting at 0 means the first memo is inserted when no lookup runs for it.
		Dim count As Object = 0

		'Insert creditMemoList into mySQL
		For Each creditMemo As CreditMemo In _creditMemoList
			' One Try per memo: a failure in parsing a field or in the database call is logged and
			' recorded, and the loop continues with the next memo. The row counters are bumped
			' only after a statement has run without throwing.
			Try
				' Cancellation is checked once per memo, before any work on it, so a memo already
				' in progress always finishes. CancelEvent is raised before leaving so the
				' listener learns why the run stopped.
				If gCancel = True Then
					RaiseEvent CancelEvent()
					Exit Sub
				Else
					' gRecordSent counts memos attempted, including ones that later fail, and is
					' reported against gTotalRecord in the progress event below.
					gRecordSent = gRecordSent + 1
				End If

				' Cleared before the lookup, so if ExecuteScalar throws, the Catch logs an empty
				' statement rather than the text built for the previous memo. That previous text
				' would point the reader at the wrong row.
				sSQLBuild = ""
				' Status and progress are raised before the lookup, so the count shown already
				' includes the memo about to be written.
				RaiseEvent StatusEvent("Sending to database: CreditMemo")
				RaiseEvent RecordEvent(gRecordSent, gTotalRecord)
				' The existence lookup runs only when gSupportUserDataField is True, gAppendData is
				' empty or RefreshFromQB is writing. When it is skipped, count keeps the value from
				' the previous memo in this loop, or 0 for the first memo. The update-or-insert
				' choice below then follows that earlier result rather than this memo's TxnID.
				If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
					' The TxnID is bound as a parameter rather than spliced into the text, so
					' quotes or other characters in it are sent as data, not as SQL. COUNT(*)
					' always returns exactly one row, so ExecuteScalar always gets a value back
					' here, zero included.
					sSQL = "SELECT COUNT(*) FROM creditmemo WHERE TxnID = @TxnID"
					' This lookup command gets its connection when it is created. The UPDATE and
					' INSERT commands below receive theirs only after their text is complete.
					commandMySQL = New MySqlCommand(sSQL, oConnMySQL)
					' If(..., "") turns a Nothing TxnID into an empty string, so the parameter
					' always carries a string value.
					commandMySQL.Parameters.AddWithValue("@TxnID", If(creditMemo.TxnID, ""))
					' When two or more header rows share this TxnID, the count is still above
					' zero. The update branch then runs, and because its WHERE clause matches on
					' TxnID alone, it rewrites all of them with the same values.
					count = commandMySQL.ExecuteScalar
					' Disposed at once. The update or insert below creates a fresh command, so
					' nothing from this lookup, including its @TxnID parameter, carries over into
					' the write.
					commandMySQL.Dispose()
				End If

				' A count above zero means a header row with this TxnID is already stored, so it
				' is updated in place. Zero means a new row is inserted.
				If count > 0 Then
					' Only non-empty fields become SET clauses, so a field that is empty in the
					' fetched memo leaves the stored column as it was rather than clearing it.
					' Example: a memo with only TimeCreated and RefNumber set gives "UPDATE
					' creditmemo Set TimeCreated=@TimeCreated,RefNumber=@RefNumber,LSData=@LSData
					' WHERE TxnID=@TxnID".
					sSQLBuild = "UPDATE creditmemo Set "
					' A fresh command with no connection and no text yet. The With block adds
					' parameters and clauses under the same tests, so the SQL text and the
					' parameter set always describe the same columns.
					commandMySQL = New MySqlCommand
					With commandMySQL
						.Parameters.Clear()

						' The SET list starts right after "Set ", and this is the only clause
						' without a leading comma; every later clause begins with one. When
						' TimeCreated is empty, the comma left after "Set " is removed once the SET
						' list is complete. Any column added ahead of this one has to take over the
						' comma-free form.
						If creditMemo.TimeCreated <> "" Then
							' Convert.ToDateTime parses with the invariant culture, so the text must
							' be in a form that culture accepts. Text it cannot read throws
							' FormatException, which lands in the Catch and skips this memo's
							' header entirely.
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(creditMemo.TimeCreated, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & "TimeCreated=@TimeCreated"
						End If
						If creditMemo.TimeModified <> "" Then
							' Every optional column follows one pattern: add the parameter, then
							' append its clause. In Visual Basic a Nothing string compares equal
							' to "", so a field the parser left unset is skipped exactly like an
							' empty one and never reaches the parameter list.
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(creditMemo.TimeModified, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",TimeModified=@TimeModified"
						End If
						If creditMemo.EditSequence <> "" Then
							' EditSequence is stored as text exactly as received. Nothing here
							' parses it, compares it with the stored value, or checks that it is
							' newer.
							.Parameters.AddWithValue("@EditSequence", creditMemo.EditSequence)
							sSQLBuild = sSQLBuild & ",EditSequence=@EditSequence"
						End If
						If creditMemo.TxnNumber <> "" Then
							' Int32.Parse throws on text that is not a whole number or lies
							' outside the Int32 range, for example "3000000000". Either way the
							' Catch skips this memo's header.
							.Parameters.AddWithValue("@TxnNumber", Int32.Parse(creditMemo.TxnNumber))
							sSQLBuild = sSQLBuild & ",TxnNumber=@TxnNumber"
						End If
						If creditMemo.CustomerRef_ListID <> "" Then
							' The ListID and FullName of each reference are tested separately. A
							' memo carrying only CustomerRef_FullName updates that column and
							' leaves the stored CustomerRef_ListID as it was. The same holds for
							' every Ref pair below, so a stored row can end up with a ListID and
							' FullName that came from different fetches.
							.Parameters.AddWithValue("@CustomerRef_ListID", creditMemo.CustomerRef_ListID)
							sSQLBuild = sSQLBuild & ",CustomerRef_ListID=@CustomerRef_ListID"
						End If
						If creditMemo.CustomerRef_FullName <> "" Then
							.Parameters.AddWithValue("@CustomerRef_FullName", creditMemo.CustomerRef_FullName)
							sSQLBuild = sSQLBuild & ",CustomerRef_FullName=@CustomerRef_FullName"
						End If
						If creditMemo.ClassRef_ListID <> "" Then
							.Parameters.AddWithValue("@ClassRef_ListID", creditMemo.ClassRef_ListID)
							sSQLBuild = sSQLBuild & ",ClassRef_ListID=@ClassRef_ListID"
						End If
						If creditMemo.ClassRef_FullName <> "" Then
							.Parameters.AddWithValue("@ClassRef_FullName", creditMemo.ClassRef_FullName)
							sSQLBuild = sSQLBuild & ",ClassRef_FullName=@ClassRef_FullName"
						End If
						If creditMemo.ARAccountRef_ListID <> "" Then
							.Parameters.AddWithValue("@ARAccountRef_ListID", creditMemo.ARAccountRef_ListID)
							sSQLBuild = sSQLBuild & ",ARAccountRef_ListID=@ARAccountRef_ListID"
						End If
						If creditMemo.ARAccountRef_FullName <> "" Then
							.Parameters.AddWithValue("@ARAccountRef_FullName", creditMemo.ARAccountRef_FullName)
							sSQLBuild = sSQLBuild & ",ARAccountRef_FullName=@ARAccountRef_FullName"
						End If
						If creditMemo.TemplateRef_ListID <> "" Then
							.Parameters.AddWithValue("@TemplateRef_ListID", creditMemo.TemplateRef_ListID)
							sSQLBuild = sSQLBuild & ",TemplateRef_ListID=@TemplateRef_ListID"
						End If
						If creditMemo.TemplateRef_FullName <> "" Then
							.Parameters.AddWithValue("@TemplateRef_FullName", creditMemo.TemplateRef_FullName)
							sSQLBuild = sSQLBuild & ",TemplateRef_FullName=@TemplateRef_FullName"
						End If
						If creditMemo.TxnDate <> "" Then
							' TxnDate, DueDate and ShipDate use the same invariant-culture parse
							' as TimeCreated. Text that parse rejects throws before
							' ExecuteNonQuery, so no column of this memo's header is changed, not
							' even the ones that parsed.
							.Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(creditMemo.TxnDate, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",TxnDate=@TxnDate"
						End If
						If creditMemo.RefNumber <> "" Then
							' RefNumber is bound as text, so a value such as "00042" keeps its
							' leading zeros. TxnNumber, by contrast, is parsed to an integer and
							' would lose them.
							.Parameters.AddWithValue("@RefNumber", creditMemo.RefNumber)
							sSQLBuild = sSQLBuild & ",RefNumber=@RefNumber"
						End If
						If creditMemo.BillAddress_Addr1 <> "" Then
							' Address lines are independent too. Example: a memo whose bill
							' address has only Addr1 and City set adds just those two SET clauses.
							' The stored Addr2 to Addr5, State, PostalCode, Country and Note keep
							' whatever they held before, even if the new address no longer has
							' them.
							.Parameters.AddWithValue("@BillAddress_Addr1", creditMemo.BillAddress_Addr1)
							sSQLBuild = sSQLBuild & ",BillAddress_Addr1=@BillAddress_Addr1"
						End If
						If creditMemo.BillAddress_Addr2 <> "" Then
							.Parameters.AddWithValue("@BillAddress_Addr2", creditMemo.BillAddress_Addr2)
							sSQLBuild = sSQLBuild & ",BillAddress_Addr2=@BillAddress_Addr2"
						End If
						If creditMemo.BillAddress_Addr3 <> "" Then
							.Parameters.AddWithValue("@BillAddress_Addr3", creditMemo.BillAddress_Addr3)
							sSQLBuild = sSQLBuild & ",BillAddress_Addr3=@BillAddress_Addr3"
						End If
						If creditMemo.BillAddress_Addr4 <> "" Then
							.Parameters.AddWithValue("@BillAddress_Addr4", creditMemo.BillAddress_Addr4)
							sSQLBuild = sSQLBuild & ",BillAddress_Addr4=@BillAddress_Addr4"
						End If
						If creditMemo.BillAddress_Addr5 <> "" Then
							.Parameters.AddWithValue("@BillAddress_Addr5", creditMemo.BillAddress_Addr5)
							sSQLBuild = sSQLBuild & ",BillAddress_Addr5=@BillAddress_Addr5"
						End If
						If creditMemo.BillAddress_City <> "" Then
							.Parameters.AddWithValue("@BillAddress_City", creditMemo.BillAddress_City)
							sSQLBuild = sSQLBuild & ",BillAddress_City=@BillAddress_City"
						End If
						If creditMemo.BillAddress_State <> "" Then
							.Parameters.AddWithValue("@BillAddress_State", creditMemo.BillAddress_State)
							sSQLBuild = sSQLBuild & ",BillAddress_State=@BillAddress_State"
						End If
						If creditMemo.BillAddress_PostalCode <> "" Then
							.Parameters.AddWithValue("@BillAddress_PostalCode", creditMemo.BillAddress_PostalCode)
							sSQLBuild = sSQLBuild & ",BillAddress_PostalCode=@BillAddress_PostalCode"
						End If
						If creditMemo.BillAddress_Country <> "" Then
							.Parameters.AddWithValue("@BillAddress_Country", creditMemo.BillAddress_Country)
							sSQLBuild = sSQLBuild & ",BillAddress_Country=@BillAddress_Country"
						End If
						If creditMemo.BillAddress_Note <> "" Then
							.Parameters.AddWithValue("@BillAddress_Note", creditMemo.BillAddress_Note)
							sSQLBuild = sSQLBuild & ",BillAddress_Note=@BillAddress_Note"
						End If
						If creditMemo.ShipAddress_Addr1 <> "" Then
							' The ship address follows the same per-line rule as the bill address.
							' The two blocks use different parameter names, so both can appear in
							' one statement without a clash.
							.Parameters.AddWithValue("@ShipAddress_Addr1", creditMemo.ShipAddress_Addr1)
							sSQLBuild = sSQLBuild & ",ShipAddress_Addr1=@ShipAddress_Addr1"
						End If
						If creditMemo.ShipAddress_Addr2 <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Addr2", creditMemo.ShipAddress_Addr2)
							sSQLBuild = sSQLBuild & ",ShipAddress_Addr2=@ShipAddress_Addr2"
						End If
						If creditMemo.ShipAddress_Addr3 <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Addr3", creditMemo.ShipAddress_Addr3)
							sSQLBuild = sSQLBuild & ",ShipAddress_Addr3=@ShipAddress_Addr3"
						End If
						If creditMemo.ShipAddress_Addr4 <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Addr4", creditMemo.ShipAddress_Addr4)
							sSQLBuild = sSQLBuild & ",ShipAddress_Addr4=@ShipAddress_Addr4"
						End If
						If creditMemo.ShipAddress_Addr5 <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Addr5", creditMemo.ShipAddress_Addr5)
							sSQLBuild = sSQLBuild & ",ShipAddress_Addr5=@ShipAddress_Addr5"
						End If
						If creditMemo.ShipAddress_City <> "" Then
							.Parameters.AddWithValue("@ShipAddress_City", creditMemo.ShipAddress_City)
							sSQLBuild = sSQLBuild & ",ShipAddress_City=@ShipAddress_City"
						End If
						If creditMemo.ShipAddress_State <> "" Then
							.Parameters.AddWithValue("@ShipAddress_State", creditMemo.ShipAddress_State)
							sSQLBuild = sSQLBuild & ",ShipAddress_State=@ShipAddress_State"
						End If
						If creditMemo.ShipAddress_PostalCode <> "" Then
							.Parameters.AddWithValue("@ShipAddress_PostalCode", creditMemo.ShipAddress_PostalCode)
							sSQLBuild = sSQLBuild & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
						End If
						If creditMemo.ShipAddress_Country <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Country", creditMemo.ShipAddress_Country)
							sSQLBuild = sSQLBuild & ",ShipAddress_Country=@ShipAddress_Country"
						End If
						If creditMemo.ShipAddress_Note <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Note", creditMemo.ShipAddress_Note)
							sSQLBuild = sSQLBuild & ",ShipAddress_Note=@ShipAddress_Note"
						End If
						If creditMemo.IsPending <> "" Then
							' Convert.ToBoolean on a string accepts only "True" or "False" in any
							' letter case. Text such as "1", "0" or "yes" throws FormatException
							' and skips the memo.
							.Parameters.AddWithValue("@IsPending", Convert.ToBoolean(creditMemo.IsPending))
							sSQLBuild = sSQLBuild & ",IsPending=@IsPending"
						End If
						If creditMemo.PONumber <> "" Then
							' PONumber and the other plain text fields are passed as strings with
							' no trimming and no length check here. Whether an over-long value is
							' accepted is decided by the server when the statement runs.
							.Parameters.AddWithValue("@PONumber", creditMemo.PONumber)
							sSQLBuild = sSQLBuild & ",PONumber=@PONumber"
						End If
						If creditMemo.TermsRef_ListID <> "" Then
							.Parameters.AddWithValue("@TermsRef_ListID", creditMemo.TermsRef_ListID)
							sSQLBuild = sSQLBuild & ",TermsRef_ListID=@TermsRef_ListID"
						End If
						If creditMemo.TermsRef_FullName <> "" Then
							.Parameters.AddWithValue("@TermsRef_FullName", creditMemo.TermsRef_FullName)
							sSQLBuild = sSQLBuild & ",TermsRef_FullName=@TermsRef_FullName"
						End If
						If creditMemo.DueDate <> "" Then
							.Parameters.AddWithValue("@DueDate", Convert.ToDateTime(creditMemo.DueDate, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",DueDate=@DueDate"
						End If
						If creditMemo.SalesRepRef_ListID <> "" Then
							.Parameters.AddWithValue("@SalesRepRef_ListID", creditMemo.SalesRepRef_ListID)
							sSQLBuild = sSQLBuild & ",SalesRepRef_ListID=@SalesRepRef_ListID"
						End If
						If creditMemo.SalesRepRef_FullName <> "" Then
							.Parameters.AddWithValue("@SalesRepRef_FullName", creditMemo.SalesRepRef_FullName)
							sSQLBuild = sSQLBuild & ",SalesRepRef_FullName=@SalesRepRef_FullName"
						End If
						If creditMemo.FOB <> "" Then
							.Parameters.AddWithValue("@FOB", creditMemo.FOB)
							sSQLBuild = sSQLBuild & ",FOB=@FOB"
						End If
						If creditMemo.ShipDate <> "" Then
							.Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(creditMemo.ShipDate, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",ShipDate=@ShipDate"
						End If
						If creditMemo.ShipMethodRef_ListID <> "" Then
							.Parameters.AddWithValue("@ShipMethodRef_ListID", creditMemo.ShipMethodRef_ListID)
							sSQLBuild = sSQLBuild & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
						End If
						If creditMemo.ShipMethodRef_FullName <> "" Then
							.Parameters.AddWithValue("@ShipMethodRef_FullName", creditMemo.ShipMethodRef_FullName)
							sSQLBuild = sSQLBuild & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
						End If
						If creditMemo.Subtotal <> "" Then
							' Convert.ToDecimal also uses the invariant culture, so "12.5" becomes
							' 12.5 whatever the regional settings.
							.Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(creditMemo.Subtotal, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",Subtotal=@Subtotal"
						End If
						If creditMemo.ItemSalesTaxRef_ListID <> "" Then
							.Parameters.AddWithValue("@ItemSalesTaxRef_ListID", creditMemo.ItemSalesTaxRef_ListID)
							sSQLBuild = sSQLBuild & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
						End If
						If creditMemo.ItemSalesTaxRef_FullName <> "" Then
							.Parameters.AddWithValue("@ItemSalesTaxRef_FullName", creditMemo.ItemSalesTaxRef_FullName)
							sSQLBuild = sSQLBuild & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
						End If
						If creditMemo.SalesTaxPercentage <> "" Then
							' Percentages are stored as written. Example: "7.25" becomes the
							' decimal 7.25, not 0.0725; nothing here scales it.
							.Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(creditMemo.SalesTaxPercentage, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",SalesTaxPercentage=@SalesTaxPercentage"
						End If
						If creditMemo.SalesTaxTotal <> "" Then
							.Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(creditMemo.SalesTaxTotal, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",SalesTaxTotal=@SalesTaxTotal"
						End If
						If creditMemo.TotalAmount <> "" Then
							' Convert.ToDecimal with the invariant culture accepts a sign and
							' thousands separators. So "-15.00" becomes -15.00 and "1,234.50"
							' becomes 1234.50, while "12 50" with an inner space throws and skips
							' the header.
							.Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(creditMemo.TotalAmount, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",TotalAmount=@TotalAmount"
						End If
						If creditMemo.CreditRemaining <> "" Then
							' CreditRemaining and CreditRemainingInHomeCurrency are parsed on
							' their own. Neither is derived here from TotalAmount or ExchangeRate,
							' so each column holds exactly the figure that arrived in the memo.
							.Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(creditMemo.CreditRemaining, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",CreditRemaining=@CreditRemaining"
						End If
						If creditMemo.CurrencyRef_ListID <> "" Then
							' CurrencyRef is a reference pair like the others. Nothing here
							' requires CurrencyRef, ExchangeRate and the home-currency amount to
							' arrive together, so any subset of them may be updated.
							.Parameters.AddWithValue("@CurrencyRef_ListID", creditMemo.CurrencyRef_ListID)
							sSQLBuild = sSQLBuild & ",CurrencyRef_ListID=@CurrencyRef_ListID"
						End If
						If creditMemo.CurrencyRef_FullName <> "" Then
							.Parameters.AddWithValue("@CurrencyRef_FullName", creditMemo.CurrencyRef_FullName)
							sSQLBuild = sSQLBuild & ",CurrencyRef_FullName=@CurrencyRef_FullName"
						End If
						If creditMemo.ExchangeRate <> "" Then
							' ExchangeRate is parsed like the amounts. The parameter is a Decimal
							' rather than a floating-point value, so no binary rounding is added
							' between the text and the column.
							.Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(creditMemo.ExchangeRate, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",ExchangeRate=@ExchangeRate"
						End If
						If creditMemo.CreditRemainingInHomeCurrency <> "" Then
							.Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(creditMemo.CreditRemainingInHomeCurrency, CultureInfo.InvariantCulture))
							sSQLBuild = sSQLBuild & ",CreditRemainingInHomeCurrency=@CreditRemainingInHomeCurrency"
						End If
						If creditMemo.Memo <> "" Then
							.Parameters.AddWithValue("@Memo", creditMemo.Memo)
							sSQLBuild = sSQLBuild & ",Memo=@Memo"
						End If
						If creditMemo.CustomerMsgRef_ListID <> "" Then
							.Parameters.AddWithValue("@CustomerMsgRef_ListID", creditMemo.CustomerMsgRef_ListID)
							sSQLBuild = sSQLBuild & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
						End If
						If creditMemo.CustomerMsgRef_FullName <> "" Then
							.Parameters.AddWithValue("@CustomerMsgRef_FullName", creditMemo.CustomerMsgRef_FullName)
							sSQLBuild = sSQLBuild & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
						End If
						If creditMemo.IsToBePrinted <> "" Then
							' IsToBePrinted, IsToBeEmailed and IsTaxIncluded follow the same
							' Convert.ToBoolean rule as IsPending. The column therefore receives a
							' Boolean parameter, not the raw text.
							.Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(creditMemo.IsToBePrinted))
							sSQLBuild = sSQLBuild & ",IsToBePrinted=@IsToBePrinted"
						End If
						If creditMemo.IsToBeEmailed <> "" Then
							.Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(creditMemo.IsToBeEmailed))
							sSQLBuild = sSQLBuild & ",IsToBeEmailed=@IsToBeEmailed"
						End If
						If creditMemo.IsTaxIncluded <> "" Then
							.Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(creditMemo.IsTaxIncluded))
							sSQLBuild = sSQLBuild & ",IsTaxIncluded=@IsTaxIncluded"
						End If
						If creditMemo.CustSalesTaxCodeRef_ListID <> "" Then
							.Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", creditMemo.CustSalesTaxCodeRef_ListID)
							sSQLBuild = sSQLBuild & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
						End If
						If creditMemo.CustSalesTaxCodeRef_FullName <> "" Then
							.Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", creditMemo.CustSalesTaxCodeRef_FullName)
							sSQLBuild = sSQLBuild & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
						End If
						If creditMemo.Other <> "" Then
							' Other is a free text column written as received, with quotes and
							' line breaks passed through as parameter data.
							.Parameters.AddWithValue("@Other", creditMemo.Other)
							sSQLBuild = sSQLBuild & ",Other=@Other"
						End If
						If creditMemo.ExternalGUID <> "" Then
							' ExternalGUID is bound as a plain string. It is not parsed into a
							' Guid, so any text is written as it stands and no format error can
							' come from this field.
							.Parameters.AddWithValue("@ExternalGUID", creditMemo.ExternalGUID)
							sSQLBuild = sSQLBuild & ",ExternalGUID=@ExternalGUID"
						End If
						If creditMemo.CustomField1 <> "" Then
							' CustomField1 through CustomField15 are written as text, each only
							' when non-empty. A custom field cleared to empty in the fetched memo
							' therefore keeps its old stored value on update rather than being
							' blanked.
							.Parameters.AddWithValue("@CustomField1", creditMemo.CustomField1)
							sSQLBuild = sSQLBuild & ",CustomField1=@CustomField1"
						End If
						If creditMemo.CustomField2 <> "" Then
							.Parameters.AddWithValue("@CustomField2", creditMemo.CustomField2)
							sSQLBuild = sSQLBuild & ",CustomField2=@CustomField2"
						End If
						If creditMemo.CustomField3 <> "" Then
							.Parameters.AddWithValue("@CustomField3", creditMemo.CustomField3)
							sSQLBuild = sSQLBuild & ",CustomField3=@CustomField3"
						End If
						If creditMemo.CustomField4 <> "" Then
							.Parameters.AddWithValue("@CustomField4", creditMemo.CustomField4)
							sSQLBuild = sSQLBuild & ",CustomField4=@CustomField4"
						End If
						If creditMemo.CustomField5 <> "" Then
							.Parameters.AddWithValue("@CustomField5", creditMemo.CustomField5)
							sSQLBuild = sSQLBuild & ",CustomField5=@CustomField5"
						End If
						If creditMemo.CustomField6 <> "" Then
							.Parameters.AddWithValue("@CustomField6", creditMemo.CustomField6)
							sSQLBuild = sSQLBuild & ",CustomField6=@CustomField6"
						End If
						If creditMemo.CustomField7 <> "" Then
							.Parameters.AddWithValue("@CustomField7", creditMemo.CustomField7)
							sSQLBuild = sSQLBuild & ",CustomField7=@CustomField7"
						End If
						If creditMemo.CustomField8 <> "" Then
							.Parameters.AddWithValue("@CustomField8", creditMemo.CustomField8)
							sSQLBuild = sSQLBuild & ",CustomField8=@CustomField8"
						End If
						If creditMemo.CustomField9 <> "" Then
							.Parameters.AddWithValue("@CustomField9", creditMemo.CustomField9)
							sSQLBuild = sSQLBuild & ",CustomField9=@CustomField9"
						End If
						If creditMemo.CustomField10 <> "" Then
							.Parameters.AddWithValue("@CustomField10", creditMemo.CustomField10)
							sSQLBuild = sSQLBuild & ",CustomField10=@CustomField10"
						End If
						If creditMemo.CustomField11 <> "" Then
							.Parameters.AddWithValue("@CustomField11", creditMemo.CustomField11)
							sSQLBuild = sSQLBuild & ",CustomField11=@CustomField11"
						End If
						If creditMemo.CustomField12 <> "" Then
							.Parameters.AddWithValue("@CustomField12", creditMemo.CustomField12)
							sSQLBuild = sSQLBuild & ",CustomField12=@CustomField12"
						End If
						If creditMemo.CustomField13 <> "" Then
							.Parameters.AddWithValue("@CustomField13", creditMemo.CustomField13)
							sSQLBuild = sSQLBuild & ",CustomField13=@CustomField13"
						End If
						If creditMemo.CustomField14 <> "" Then
							.Parameters.AddWithValue("@CustomField14", creditMemo.CustomField14)
							sSQLBuild = sSQLBuild & ",CustomField14=@CustomField14"
						End If
						If creditMemo.CustomField15 <> "" Then
							.Parameters.AddWithValue("@CustomField15", creditMemo.CustomField15)
							sSQLBuild = sSQLBuild & ",CustomField15=@CustomField15"
						End If
						' LSData is written on every update as an empty string, whatever the memo
						' holds. The insert branch never names this column, so a new row gets the
						' column's own default instead.
						.Parameters.AddWithValue("@LSData", "")
						sSQLBuild = sSQLBuild & ",LSData=@LSData"
						' LSData is appended whatever the memo holds, so the SET list is never
						' empty when this Replace runs. The statement always has at least one
						' assignment, even for a memo whose other fields are all empty.
						sSQLBuild = sSQLBuild.Replace("UPDATE creditmemo Set ,", "UPDATE creditmemo Set ")
						' UserData is appended after the comma cleanup. That works because LSData
						' always comes before it, so the leading comma is always correct here. Any
						' column added after this point must also carry its leading comma.
						If creditMemo.UserData <> "" Then
							.Parameters.AddWithValue("@UserData", creditMemo.UserData)
							sSQLBuild = sSQLBuild & ",UserData=@UserData"
						End If

						' This is the only column that is written as a parameter in both branches
						' of the decision. A Nothing TxnID becomes an empty string, so the WHERE
						' clause then targets rows stored with an empty TxnID.
						.Parameters.AddWithValue("@TxnID", If(creditMemo.TxnID, ""))
						sSQLBuild = sSQLBuild & " WHERE TxnID=@TxnID"
						' The command is built detached and bound to oConnMySQL only here. Its
						' text is the string assembled above, and every placeholder in it already
						' has a value in Parameters.
						.Connection = oConnMySQL
						.CommandType = CommandType.Text
						.CommandText = sSQLBuild
					End With
					' gRowsUpdated counts statements run, one per memo, not the number of rows
					' MySQL reports as changed.
					commandMySQL.ExecuteNonQuery()
					commandMySQL.Dispose()
					GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
				Else
					' The builder strings are shared by every memo and every pass, so they are
					' reset before each statement. A leftover fragment would corrupt the next
					' column list.
					sValueBuild = ""
					sValueInsert = ""
					' The opening parenthesis is part of this prefix. The column list, the VALUES
					' keyword and the closing parenthesis are added in one step only after every
					' field has been tested.
					sSQLBuild = "INSERT INTO creditmemo ( "
					commandMySQL = New MySqlCommand
					With commandMySQL
						.Parameters.Clear()

						' TxnID is the first column and the only one without a leading comma. When
						' TxnID is empty, the leading "," is trimmed from both lists when they are
						' joined.
						If creditMemo.TxnID <> "" Then
							' In the insert, TxnID is a stored column; in the update it appears
							' only in the WHERE clause. A Nothing or empty TxnID fails this test,
							' so the new row is written with the TxnID column left out of the
							' statement.
							.Parameters.AddWithValue("@TxnID", creditMemo.TxnID)
							sValueInsert = sValueInsert & "TxnID"
							sValueBuild = sValueBuild & "@TxnID"
						End If
						If creditMemo.TimeCreated <> "" Then
							' Dates are parsed here exactly as in the update. A text rejected here
							' would also be rejected there, so which branch a memo takes never
							' changes whether its header is written.
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(creditMemo.TimeCreated, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",TimeCreated"
							sValueBuild = sValueBuild & ",@TimeCreated"
						End If
						If creditMemo.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(creditMemo.TimeModified, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",TimeModified"
							sValueBuild = sValueBuild & ",@TimeModified"
						End If
						If creditMemo.EditSequence <> "" Then
							.Parameters.AddWithValue("@EditSequence", creditMemo.EditSequence)
							sValueInsert = sValueInsert & ",EditSequence"
							sValueBuild = sValueBuild & ",@EditSequence"
						End If
						If creditMemo.TxnNumber <> "" Then
							' Same Int32.Parse rule as in the update: text that is not a whole
							' number, or is outside the Int32 range, throws and skips the insert
							' for this memo.
							.Parameters.AddWithValue("@TxnNumber", Int32.Parse(creditMemo.TxnNumber))
							sValueInsert = sValueInsert & ",TxnNumber"
							sValueBuild = sValueBuild & ",@TxnNumber"
						End If
						If creditMemo.CustomerRef_ListID <> "" Then
							' Reference pairs are again tested one side at a time. A new row may
							' therefore get a FullName with no ListID, or the reverse, depending
							' only on what the memo carried.
							.Parameters.AddWithValue("@CustomerRef_ListID", creditMemo.CustomerRef_ListID)
							sValueInsert = sValueInsert & ",CustomerRef_ListID"
							sValueBuild = sValueBuild & ",@CustomerRef_ListID"
						End If
						If creditMemo.CustomerRef_FullName <> "" Then
							.Parameters.AddWithValue("@CustomerRef_FullName", creditMemo.CustomerRef_FullName)
							sValueInsert = sValueInsert & ",CustomerRef_FullName"
							sValueBuild = sValueBuild & ",@CustomerRef_FullName"
						End If
						If creditMemo.ClassRef_ListID <> "" Then
							.Parameters.AddWithValue("@ClassRef_ListID", creditMemo.ClassRef_ListID)
							sValueInsert = sValueInsert & ",ClassRef_ListID"
							sValueBuild = sValueBuild & ",@ClassRef_ListID"
						End If
						If creditMemo.ClassRef_FullName <> "" Then
							.Parameters.AddWithValue("@ClassRef_FullName", creditMemo.ClassRef_FullName)
							sValueInsert = sValueInsert & ",ClassRef_FullName"
							sValueBuild = sValueBuild & ",@ClassRef_FullName"
						End If
						If creditMemo.ARAccountRef_ListID <> "" Then
							.Parameters.AddWithValue("@ARAccountRef_ListID", creditMemo.ARAccountRef_ListID)
							sValueInsert = sValueInsert & ",ARAccountRef_ListID"
							sValueBuild = sValueBuild & ",@ARAccountRef_ListID"
						End If
						If creditMemo.ARAccountRef_FullName <> "" Then
							.Parameters.AddWithValue("@ARAccountRef_FullName", creditMemo.ARAccountRef_FullName)
							sValueInsert = sValueInsert & ",ARAccountRef_FullName"
							sValueBuild = sValueBuild & ",@ARAccountRef_FullName"
						End If
						If creditMemo.TemplateRef_ListID <> "" Then
							.Parameters.AddWithValue("@TemplateRef_ListID", creditMemo.TemplateRef_ListID)
							sValueInsert = sValueInsert & ",TemplateRef_ListID"
							sValueBuild = sValueBuild & ",@TemplateRef_ListID"
						End If
						If creditMemo.TemplateRef_FullName <> "" Then
							.Parameters.AddWithValue("@TemplateRef_FullName", creditMemo.TemplateRef_FullName)
							sValueInsert = sValueInsert & ",TemplateRef_FullName"
							sValueBuild = sValueBuild & ",@TemplateRef_FullName"
						End If
						If creditMemo.TxnDate <> "" Then
							.Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(creditMemo.TxnDate, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",TxnDate"
							sValueBuild = sValueBuild & ",@TxnDate"
						End If
						If creditMemo.RefNumber <> "" Then
							.Parameters.AddWithValue("@RefNumber", creditMemo.RefNumber)
							sValueInsert = sValueInsert & ",RefNumber"
							sValueBuild = sValueBuild & ",@RefNumber"
						End If
						If creditMemo.BillAddress_Addr1 <> "" Then
							' Each column name and its placeholder are appended in the same If
							' block. That keeps the two lists in step whatever the order of the
							' blocks, so columns can be reordered freely as long as each block
							' keeps both appends.
							.Parameters.AddWithValue("@BillAddress_Addr1", creditMemo.BillAddress_Addr1)
							sValueInsert = sValueInsert & ",BillAddress_Addr1"
							sValueBuild = sValueBuild & ",@BillAddress_Addr1"
						End If
						If creditMemo.BillAddress_Addr2 <> "" Then
							.Parameters.AddWithValue("@BillAddress_Addr2", creditMemo.BillAddress_Addr2)
							sValueInsert = sValueInsert & ",BillAddress_Addr2"
							sValueBuild = sValueBuild & ",@BillAddress_Addr2"
						End If
						If creditMemo.BillAddress_Addr3 <> "" Then
							.Parameters.AddWithValue("@BillAddress_Addr3", creditMemo.BillAddress_Addr3)
							sValueInsert = sValueInsert & ",BillAddress_Addr3"
							sValueBuild = sValueBuild & ",@BillAddress_Addr3"
						End If
						If creditMemo.BillAddress_Addr4 <> "" Then
							.Parameters.AddWithValue("@BillAddress_Addr4", creditMemo.BillAddress_Addr4)
							sValueInsert = sValueInsert & ",BillAddress_Addr4"
							sValueBuild = sValueBuild & ",@BillAddress_Addr4"
						End If
						If creditMemo.BillAddress_Addr5 <> "" Then
							.Parameters.AddWithValue("@BillAddress_Addr5", creditMemo.BillAddress_Addr5)
							sValueInsert = sValueInsert & ",BillAddress_Addr5"
							sValueBuild = sValueBuild & ",@BillAddress_Addr5"
						End If
						If creditMemo.BillAddress_City <> "" Then
							.Parameters.AddWithValue("@BillAddress_City", creditMemo.BillAddress_City)
							sValueInsert = sValueInsert & ",BillAddress_City"
							sValueBuild = sValueBuild & ",@BillAddress_City"
						End If
						If creditMemo.BillAddress_State <> "" Then
							.Parameters.AddWithValue("@BillAddress_State", creditMemo.BillAddress_State)
							sValueInsert = sValueInsert & ",BillAddress_State"
							sValueBuild = sValueBuild & ",@BillAddress_State"
						End If
						If creditMemo.BillAddress_PostalCode <> "" Then
							.Parameters.AddWithValue("@BillAddress_PostalCode", creditMemo.BillAddress_PostalCode)
							sValueInsert = sValueInsert & ",BillAddress_PostalCode"
							sValueBuild = sValueBuild & ",@BillAddress_PostalCode"
						End If
						If creditMemo.BillAddress_Country <> "" Then
							.Parameters.AddWithValue("@BillAddress_Country", creditMemo.BillAddress_Country)
							sValueInsert = sValueInsert & ",BillAddress_Country"
							sValueBuild = sValueBuild & ",@BillAddress_Country"
						End If
						If creditMemo.BillAddress_Note <> "" Then
							.Parameters.AddWithValue("@BillAddress_Note", creditMemo.BillAddress_Note)
							sValueInsert = sValueInsert & ",BillAddress_Note"
							sValueBuild = sValueBuild & ",@BillAddress_Note"
						End If
						If creditMemo.ShipAddress_Addr1 <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Addr1", creditMemo.ShipAddress_Addr1)
							sValueInsert = sValueInsert & ",ShipAddress_Addr1"
							sValueBuild = sValueBuild & ",@ShipAddress_Addr1"
						End If
						If creditMemo.ShipAddress_Addr2 <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Addr2", creditMemo.ShipAddress_Addr2)
							sValueInsert = sValueInsert & ",ShipAddress_Addr2"
							sValueBuild = sValueBuild & ",@ShipAddress_Addr2"
						End If
						If creditMemo.ShipAddress_Addr3 <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Addr3", creditMemo.ShipAddress_Addr3)
							sValueInsert = sValueInsert & ",ShipAddress_Addr3"
							sValueBuild = sValueBuild & ",@ShipAddress_Addr3"
						End If
						If creditMemo.ShipAddress_Addr4 <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Addr4", creditMemo.ShipAddress_Addr4)
							sValueInsert = sValueInsert & ",ShipAddress_Addr4"
							sValueBuild = sValueBuild & ",@ShipAddress_Addr4"
						End If
						If creditMemo.ShipAddress_Addr5 <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Addr5", creditMemo.ShipAddress_Addr5)
							sValueInsert = sValueInsert & ",ShipAddress_Addr5"
							sValueBuild = sValueBuild & ",@ShipAddress_Addr5"
						End If
						If creditMemo.ShipAddress_City <> "" Then
							.Parameters.AddWithValue("@ShipAddress_City", creditMemo.ShipAddress_City)
							sValueInsert = sValueInsert & ",ShipAddress_City"
							sValueBuild = sValueBuild & ",@ShipAddress_City"
						End If
						If creditMemo.ShipAddress_State <> "" Then
							.Parameters.AddWithValue("@ShipAddress_State", creditMemo.ShipAddress_State)
							sValueInsert = sValueInsert & ",ShipAddress_State"
							sValueBuild = sValueBuild & ",@ShipAddress_State"
						End If
						If creditMemo.ShipAddress_PostalCode <> "" Then
							.Parameters.AddWithValue("@ShipAddress_PostalCode", creditMemo.ShipAddress_PostalCode)
							sValueInsert = sValueInsert & ",ShipAddress_PostalCode"
							sValueBuild = sValueBuild & ",@ShipAddress_PostalCode"
						End If
						If creditMemo.ShipAddress_Country <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Country", creditMemo.ShipAddress_Country)
							sValueInsert = sValueInsert & ",ShipAddress_Country"
							sValueBuild = sValueBuild & ",@ShipAddress_Country"
						End If
						If creditMemo.ShipAddress_Note <> "" Then
							.Parameters.AddWithValue("@ShipAddress_Note", creditMemo.ShipAddress_Note)
							sValueInsert = sValueInsert & ",ShipAddress_Note"
							sValueBuild = sValueBuild & ",@ShipAddress_Note"
						End If
						If creditMemo.IsPending <> "" Then
							' Boolean text is parsed before either list grows. If the parse
							' throws, the Catch logs only the prefix "INSERT INTO creditmemo ( ",
							' because the lists are joined into sSQLBuild only at the end.
							.Parameters.AddWithValue("@IsPending", Convert.ToBoolean(creditMemo.IsPending))
							sValueInsert = sValueInsert & ",IsPending"
							sValueBuild = sValueBuild & ",@IsPending"
						End If
						If creditMemo.PONumber <> "" Then
							.Parameters.AddWithValue("@PONumber", creditMemo.PONumber)
							sValueInsert = sValueInsert & ",PONumber"
							sValueBuild = sValueBuild & ",@PONumber"
						End If
						If creditMemo.TermsRef_ListID <> "" Then
							.Parameters.AddWithValue("@TermsRef_ListID", creditMemo.TermsRef_ListID)
							sValueInsert = sValueInsert & ",TermsRef_ListID"
							sValueBuild = sValueBuild & ",@TermsRef_ListID"
						End If
						If creditMemo.TermsRef_FullName <> "" Then
							.Parameters.AddWithValue("@TermsRef_FullName", creditMemo.TermsRef_FullName)
							sValueInsert = sValueInsert & ",TermsRef_FullName"
							sValueBuild = sValueBuild & ",@TermsRef_FullName"
						End If
						If creditMemo.DueDate <> "" Then
							.Parameters.AddWithValue("@DueDate", Convert.ToDateTime(creditMemo.DueDate, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",DueDate"
							sValueBuild = sValueBuild & ",@DueDate"
						End If
						If creditMemo.SalesRepRef_ListID <> "" Then
							.Parameters.AddWithValue("@SalesRepRef_ListID", creditMemo.SalesRepRef_ListID)
							sValueInsert = sValueInsert & ",SalesRepRef_ListID"
							sValueBuild = sValueBuild & ",@SalesRepRef_ListID"
						End If
						If creditMemo.SalesRepRef_FullName <> "" Then
							.Parameters.AddWithValue("@SalesRepRef_FullName", creditMemo.SalesRepRef_FullName)
							sValueInsert = sValueInsert & ",SalesRepRef_FullName"
							sValueBuild = sValueBuild & ",@SalesRepRef_FullName"
						End If
						If creditMemo.FOB <> "" Then
							.Parameters.AddWithValue("@FOB", creditMemo.FOB)
							sValueInsert = sValueInsert & ",FOB"
							sValueBuild = sValueBuild & ",@FOB"
						End If
						If creditMemo.ShipDate <> "" Then
							.Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(creditMemo.ShipDate, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",ShipDate"
							sValueBuild = sValueBuild & ",@ShipDate"
						End If
						If creditMemo.ShipMethodRef_ListID <> "" Then
							.Parameters.AddWithValue("@ShipMethodRef_ListID", creditMemo.ShipMethodRef_ListID)
							sValueInsert = sValueInsert & ",ShipMethodRef_ListID"
							sValueBuild = sValueBuild & ",@ShipMethodRef_ListID"
						End If
						If creditMemo.ShipMethodRef_FullName <> "" Then
							.Parameters.AddWithValue("@ShipMethodRef_FullName", creditMemo.ShipMethodRef_FullName)
							sValueInsert = sValueInsert & ",ShipMethodRef_FullName"
							sValueBuild = sValueBuild & ",@ShipMethodRef_FullName"
						End If
						If creditMemo.Subtotal <> "" Then
							' Amounts are bound as Decimal here, as in the update branch. A memo
							' inserted once and later updated therefore gets the same stored
							' values for the same text.
							.Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(creditMemo.Subtotal, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",Subtotal"
							sValueBuild = sValueBuild & ",@Subtotal"
						End If
						If creditMemo.ItemSalesTaxRef_ListID <> "" Then
							.Parameters.AddWithValue("@ItemSalesTaxRef_ListID", creditMemo.ItemSalesTaxRef_ListID)
							sValueInsert = sValueInsert & ",ItemSalesTaxRef_ListID"
							sValueBuild = sValueBuild & ",@ItemSalesTaxRef_ListID"
						End If
						If creditMemo.ItemSalesTaxRef_FullName <> "" Then
							.Parameters.AddWithValue("@ItemSalesTaxRef_FullName", creditMemo.ItemSalesTaxRef_FullName)
							sValueInsert = sValueInsert & ",ItemSalesTaxRef_FullName"
							sValueBuild = sValueBuild & ",@ItemSalesTaxRef_FullName"
						End If
						If creditMemo.SalesTaxPercentage <> "" Then
							.Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(creditMemo.SalesTaxPercentage, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",SalesTaxPercentage"
							sValueBuild = sValueBuild & ",@SalesTaxPercentage"
						End If
						If creditMemo.SalesTaxTotal <> "" Then
							.Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(creditMemo.SalesTaxTotal, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",SalesTaxTotal"
							sValueBuild = sValueBuild & ",@SalesTaxTotal"
						End If
						If creditMemo.TotalAmount <> "" Then
							.Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(creditMemo.TotalAmount, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",TotalAmount"
							sValueBuild = sValueBuild & ",@TotalAmount"
						End If
						If creditMemo.CreditRemaining <> "" Then
							.Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(creditMemo.CreditRemaining, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",CreditRemaining"
							sValueBuild = sValueBuild & ",@CreditRemaining"
						End If
						If creditMemo.CurrencyRef_ListID <> "" Then
							.Parameters.AddWithValue("@CurrencyRef_ListID", creditMemo.CurrencyRef_ListID)
							sValueInsert = sValueInsert & ",CurrencyRef_ListID"
							sValueBuild = sValueBuild & ",@CurrencyRef_ListID"
						End If
						If creditMemo.CurrencyRef_FullName <> "" Then
							.Parameters.AddWithValue("@CurrencyRef_FullName", creditMemo.CurrencyRef_FullName)
							sValueInsert = sValueInsert & ",CurrencyRef_FullName"
							sValueBuild = sValueBuild & ",@CurrencyRef_FullName"
						End If
						If creditMemo.ExchangeRate <> "" Then
							.Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(creditMemo.ExchangeRate, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",ExchangeRate"
							sValueBuild = sValueBuild & ",@ExchangeRate"
						End If
						If creditMemo.CreditRemainingInHomeCurrency <> "" Then
							.Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(creditMemo.CreditRemainingInHomeCurrency, CultureInfo.InvariantCulture))
							sValueInsert = sValueInsert & ",CreditRemainingInHomeCurrency"
							sValueBuild = sValueBuild & ",@CreditRemainingInHomeCurrency"
						End If
						If creditMemo.Memo <> "" Then
							' Memo is free text bound as a parameter, so line breaks or quotes in
							' it reach the column unchanged.
							.Parameters.AddWithValue("@Memo", creditMemo.Memo)
							sValueInsert = sValueInsert & ",Memo"
							sValueBuild = sValueBuild & ",@Memo"
						End If
						If creditMemo.CustomerMsgRef_ListID <> "" Then
							.Parameters.AddWithValue("@CustomerMsgRef_ListID", creditMemo.CustomerMsgRef_ListID)
							sValueInsert = sValueInsert & ",CustomerMsgRef_ListID"
							sValueBuild = sValueBuild & ",@CustomerMsgRef_ListID"
						End If
						If creditMemo.CustomerMsgRef_FullName <> "" Then
							.Parameters.AddWithValue("@CustomerMsgRef_FullName", creditMemo.CustomerMsgRef_FullName)
							sValueInsert = sValueInsert & ",CustomerMsgRef_FullName"
							sValueBuild = sValueBuild & ",@CustomerMsgRef_FullName"
						End If
						If creditMemo.IsToBePrinted <> "" Then
							.Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(creditMemo.IsToBePrinted))
							sValueInsert = sValueInsert & ",IsToBePrinted"
							sValueBuild = sValueBuild & ",@IsToBePrinted"
						End If
						If creditMemo.IsToBeEmailed <> "" Then
							.Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(creditMemo.IsToBeEmailed))
							sValueInsert = sValueInsert & ",IsToBeEmailed"
							sValueBuild = sValueBuild & ",@IsToBeEmailed"
						End If
						If creditMemo.IsTaxIncluded <> "" Then
							.Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(creditMemo.IsTaxIncluded))
							sValueInsert = sValueInsert & ",IsTaxIncluded"
							sValueBuild = sValueBuild & ",@IsTaxIncluded"
						End If
						If creditMemo.CustSalesTaxCodeRef_ListID <> "" Then
							.Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", creditMemo.CustSalesTaxCodeRef_ListID)
							sValueInsert = sValueInsert & ",CustSalesTaxCodeRef_ListID"
							sValueBuild = sValueBuild & ",@CustSalesTaxCodeRef_ListID"
						End If
						If creditMemo.CustSalesTaxCodeRef_FullName <> "" Then
							.Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", creditMemo.CustSalesTaxCodeRef_FullName)
							sValueInsert = sValueInsert & ",CustSalesTaxCodeRef_FullName"
							sValueBuild = sValueBuild & ",@CustSalesTaxCodeRef_FullName"
						End If
						If creditMemo.Other <> "" Then
							.Parameters.AddWithValue("@Other", creditMemo.Other)
							sValueInsert = sValueInsert & ",Other"
							sValueBuild = sValueBuild & ",@Other"
						End If
						If creditMemo.ExternalGUID <> "" Then
							.Parameters.AddWithValue("@ExternalGUID", creditMemo.ExternalGUID)
							sValueInsert = sValueInsert & ",ExternalGUID"
							sValueBuild = sValueBuild & ",@ExternalGUID"
						End If
						If creditMemo.CustomField1 <> "" Then
							' Header custom fields on insert: a field that is empty now is simply
							' absent from the column list, so there is no older value to preserve
							' as there is on update.
							.Parameters.AddWithValue("@CustomField1", creditMemo.CustomField1)
							sValueInsert = sValueInsert & ",CustomField1"
							sValueBuild = sValueBuild & ",@CustomField1"
						End If
						If creditMemo.CustomField2 <> "" Then
							.Parameters.AddWithValue("@CustomField2", creditMemo.CustomField2)
							sValueInsert = sValueInsert & ",CustomField2"
							sValueBuild = sValueBuild & ",@CustomField2"
						End If
						If creditMemo.CustomField3 <> "" Then
							.Parameters.AddWithValue("@CustomField3", creditMemo.CustomField3)
							sValueInsert = sValueInsert & ",CustomField3"
							sValueBuild = sValueBuild & ",@CustomField3"
						End If
						If creditMemo.CustomField4 <> "" Then
							.Parameters.AddWithValue("@CustomField4", creditMemo.CustomField4)
							sValueInsert = sValueInsert & ",CustomField4"
							sValueBuild = sValueBuild & ",@CustomField4"
						End If
						If creditMemo.CustomField5 <> "" Then
							.Parameters.AddWithValue("@CustomField5", creditMemo.CustomField5)
							sValueInsert = sValueInsert & ",CustomField5"
							sValueBuild = sValueBuild & ",@CustomField5"
						End If
						If creditMemo.CustomField6 <> "" Then
							.Parameters.AddWithValue("@CustomField6", creditMemo.CustomField6)
							sValueInsert = sValueInsert & ",CustomField6"
							sValueBuild = sValueBuild & ",@CustomField6"
						End If
						If creditMemo.CustomField7 <> "" Then
							.Parameters.AddWithValue("@CustomField7", creditMemo.CustomField7)
							sValueInsert = sValueInsert & ",CustomField7"
							sValueBuild = sValueBuild & ",@CustomField7"
						End If
						If creditMemo.CustomField8 <> "" Then
							.Parameters.AddWithValue("@CustomField8", creditMemo.CustomField8)
							sValueInsert = sValueInsert & ",CustomField8"
							sValueBuild = sValueBuild & ",@CustomField8"
						End If
						If creditMemo.CustomField9 <> "" Then
							.Parameters.AddWithValue("@CustomField9", creditMemo.CustomField9)
							sValueInsert = sValueInsert & ",CustomField9"
							sValueBuild = sValueBuild & ",@CustomField9"
						End If
						If creditMemo.CustomField10 <> "" Then
							.Parameters.AddWithValue("@CustomField10", creditMemo.CustomField10)
							sValueInsert = sValueInsert & ",CustomField10"
							sValueBuild = sValueBuild & ",@CustomField10"
						End If
						If creditMemo.CustomField11 <> "" Then
							.Parameters.AddWithValue("@CustomField11", creditMemo.CustomField11)
							sValueInsert = sValueInsert & ",CustomField11"
							sValueBuild = sValueBuild & ",@CustomField11"
						End If
						If creditMemo.CustomField12 <> "" Then
							.Parameters.AddWithValue("@CustomField12", creditMemo.CustomField12)
							sValueInsert = sValueInsert & ",CustomField12"
							sValueBuild = sValueBuild & ",@CustomField12"
						End If
						If creditMemo.CustomField13 <> "" Then
							.Parameters.AddWithValue("@CustomField13", creditMemo.CustomField13)
							sValueInsert = sValueInsert & ",CustomField13"
							sValueBuild = sValueBuild & ",@CustomField13"
						End If
						If creditMemo.CustomField14 <> "" Then
							.Parameters.AddWithValue("@CustomField14", creditMemo.CustomField14)
							sValueInsert = sValueInsert & ",CustomField14"
							sValueBuild = sValueBuild & ",@CustomField14"
						End If
						If creditMemo.CustomField15 <> "" Then
							.Parameters.AddWithValue("@CustomField15", creditMemo.CustomField15)
							sValueInsert = sValueInsert & ",CustomField15"
							sValueBuild = sValueBuild & ",@CustomField15"
						End If
						If creditMemo.UserData <> "" Then
							' UserData is the last optional column. Unlike the update, the insert
							' has no LSData entry before it. On a memo with no other fields set,
							' UserData opens the list, and the join trims its comma.
							.Parameters.AddWithValue("@UserData", creditMemo.UserData)
							sValueInsert = sValueInsert & ",UserData"
							sValueBuild = sValueBuild & ",@UserData"
						End If

						' The column list and the value list are appended in the same order, so
						' the n-th column always pairs with the n-th placeholder. Example: a memo
						' with only TxnID and RefNumber set gives "INSERT INTO creditmemo (
						' TxnID,RefNumber ) VALUES ( @TxnID,@RefNumber )". Columns left out take
						' the table defaults.
						sSQLBuild = sSQLBuild & sValueInsert.TrimStart(","c) & " ) VALUES ( " & sValueBuild.TrimStart(","c) & " )"
						.Connection = oConnMySQL
						.CommandType = CommandType.Text
						.CommandText = sSQLBuild
					End With
					' If the server rejects the row, the exception skips the Dispose and
					' gRowsAdded below and goes to the Catch. The memo is then counted in
					' gRecordSent but in neither row counter.
					commandMySQL.ExecuteNonQuery()
					commandMySQL.Dispose()
					' gRowsAdded counts inserts that ran without throwing, one per memo.
					GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
				End If
			Catch ex As Exception
				' Releases whichever command was in use when the failure happened: the lookup
				' command, or the UPDATE or INSERT command being built or run. None of these
				' reached its own Dispose call before the throw.
				If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
				' The log line carries the TxnID and the statement text with its placeholders, not
				' the values bound to them. NewError records the failure against TableNameQB.
				' Neither rethrows, so the caller sees no exception from this memo.
				glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & creditMemo.TxnID & ". " & sSQLBuild & " " & ex.Message, gMyName, False)
				' The key argument is an empty string here, while ModRecords passes
				' gIDKEYUpdating. The TxnID appears in the log line above, but this error record
				' carries only ex.Message.
				NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "", Nothing)
			End Try
		Next

		'LinkedTxnList
		If gSupportSubTablesPopulate = True Then
			' Second pass, run only when gSupportSubTablesPopulate is True. It walks every memo in
			' the list, including any whose header write failed above, since that failure is not
			' tracked here.
			For Each creditMemo As CreditMemo In _creditMemoList
				' A memo with no linked transactions skips this block, and the Else below only
				' deletes the rows already stored for it in linkedtxnret. The line-item and
				' line-group passes below follow the same rule for their own lists.
				If creditMemo.linkedTxnList.Count > 0 Then
					' The Try is per memo and sits inside the count test. A memo with no linked
					' transactions never enters it, so its delete in the Else runs without this
					' error handling.
					Try
						' The cancel check runs only for memos that have linked transactions, once
						' per memo, before its delete. A request made while a memo's rows are
						' being inserted lets that memo finish.
						If gCancel = True Then
							' This check comes before START TRANSACTION, so leaving here never
							' leaves a transaction begun by this pass unfinished.
							RaiseEvent CancelEvent()
							Exit Sub
						End If

						'Delete all child records before sending to DB
						ExecMySQLTxnText("START TRANSACTION")
						' Old rows are cleared by the memo's TxnID, not by any id on the LinkedTxn
						' objects. Rows stored for this memo are replaced as a whole set rather
						' than matched one by one, so a linked transaction dropped upstream also
						' disappears here.
						DeleteChildRecordFromDB("linkedtxnret", creditMemo.TxnID)
						' The delete runs once per memo, before its first insert, so rows inserted
						' by the loop below are not removed by it.
						RaiseEvent StatusEvent("Sending to database: LinkedTxn")
						' x counts from 1 to y within this memo only, so progress in the child
						' passes restarts for each memo instead of using gRecordSent and
						' gTotalRecord. Example: three linked transactions raise RecordEvent(1,
						' 3), RecordEvent(2, 3) and RecordEvent(3, 3).
						Dim x As Long = 0
						' y is fixed before the loop, and the list is not changed while it is
						' walked. Unless an insert fails first, the last progress event reports x
						' equal to y.
						Dim y As Long = creditMemo.linkedTxnList.Count

						' Rows are inserted in list order. SeqNum, when present, is written from
						' each LinkedTxn object and is not assigned from the loop counter.
						For Each LinkedTxn As LinkedTxn In creditMemo.linkedTxnList
							x = x + 1
							' Raised before the row is built, so a listener sees x for the row
							' about to be written. After a failure, the last x reported is the one
							' for the failed row.
							RaiseEvent RecordEvent(x, y)

							' The builders are cleared for every row, so the columns and
							' placeholders of one linked transaction never carry into the next
							' statement.
							sValueInsert = ""
							sValueBuild = ""
							sSQLBuild = "INSERT INTO linkedtxnret ( "
							commandMySQL = New MySqlCommand
							With commandMySQL
								.Parameters.Clear()

								' As in the header insert, the first column carries no comma and
								' all later ones do; an empty TxnID leaves a leading "," that is
								' trimmed when the lists are joined.
								If LinkedTxn.TxnID <> "" Then
									' This TxnID comes from the LinkedTxn object itself. Nothing
									' here copies the memo's TxnID into it, so the memo's TxnID is
									' used in this pass only by the delete above.
									.Parameters.AddWithValue("@TxnID", LinkedTxn.TxnID)
									sValueInsert = sValueInsert & "TxnID"
									sValueBuild = sValueBuild & "@TxnID"
								End If
								If LinkedTxn.TxnType <> "" Then
									' TxnType and LinkType are written as text exactly as
									' received. No mapping or check on their values happens here.
									.Parameters.AddWithValue("@TxnType", LinkedTxn.TxnType)
									sValueInsert = sValueInsert & ",TxnType"
									sValueBuild = sValueBuild & ",@TxnType"
								End If
								If LinkedTxn.TxnDate <> "" Then
									.Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(LinkedTxn.TxnDate, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",TxnDate"
									sValueBuild = sValueBuild & ",@TxnDate"
								End If
								If LinkedTxn.RefNumber <> "" Then
									.Parameters.AddWithValue("@RefNumber", LinkedTxn.RefNumber)
									sValueInsert = sValueInsert & ",RefNumber"
									sValueBuild = sValueBuild & ",@RefNumber"
								End If
								If LinkedTxn.LinkType <> "" Then
									.Parameters.AddWithValue("@LinkType", LinkedTxn.LinkType)
									sValueInsert = sValueInsert & ",LinkType"
									sValueBuild = sValueBuild & ",@LinkType"
								End If
								If LinkedTxn.Amount <> "" Then
									' Amount uses the same invariant decimal parse as the header
									' amounts. A sign in the text is kept, so a negative amount
									' stays negative in the column.
									.Parameters.AddWithValue("@Amount", Convert.ToDecimal(LinkedTxn.Amount, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",Amount"
									sValueBuild = sValueBuild & ",@Amount"
								End If
								If LinkedTxn.PARENT_IDKEY <> "" Then
									' Written only if the LinkedTxn carries one; when it is empty,
									' the column is left out of this insert.
									.Parameters.AddWithValue("@PARENT_IDKEY", LinkedTxn.PARENT_IDKEY)
									sValueInsert = sValueInsert & ",PARENT_IDKEY"
									sValueBuild = sValueBuild & ",@PARENT_IDKEY"
								End If
								' SeqNum is tested as text. Int32.Parse then needs that text to be
								' a whole number within the Int32 range, or the rest of this
								' memo's linked transactions are skipped.
								If CStr(LinkedTxn.SeqNum) <> "" Then
									' Int32.Parse uses the current culture with integer style.
									' Surrounding spaces and a leading sign are allowed, but text
									' with a decimal point, such as "2.0", throws FormatException.
									.Parameters.AddWithValue("@SeqNum", Int32.Parse(LinkedTxn.SeqNum))
									sValueInsert = sValueInsert & ",SeqNum"
									sValueBuild = sValueBuild & ",@SeqNum"
								End If
								' Example: a linked transaction with TxnID, TxnType and SeqNum set
								' gives "INSERT INTO linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES
								' ( @TxnID,@TxnType,@SeqNum )".
								sSQLBuild = sSQLBuild & sValueInsert.TrimStart(","c) & " ) VALUES ( " & sValueBuild.TrimStart(","c) & " )"
								.Connection = oConnMySQL
								.CommandType = CommandType.Text
								.CommandText = sSQLBuild
							End With
							' Each row is inserted by its own command inside this memo's
							' transaction. If one insert fails, the delete above and the rows
							' already inserted for this memo are rolled back. The remaining rows
							' of this memo are skipped, and the loop moves on to the next memo.
							commandMySQL.ExecuteNonQuery()
							' Disposed after each row. The next iteration builds a new command, so
							' no parameter from this row is reused.
							commandMySQL.Dispose()
						Next
						' Reached only after every linked transaction of this memo has been
						' inserted. It makes the delete and all of this memo's inserts permanent
						' together.
						ExecMySQLTxnText("COMMIT")
					Catch ex As Exception
						If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
						' RollbackMySQLTxn runs before the log and error calls. If writing the log
						' entry then threw, the transaction would already be closed.
						RollbackMySQLTxn()
						' The TxnID logged here is the memo's, not the linked transaction's, and
						' the statement text is the one that failed.
						glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & creditMemo.TxnID & ". " & sSQLBuild & " " & ex.Message, gMyName, False)
						NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "", Nothing)
					End Try
				Else
					' With no linked transactions, the stored rows are only removed. This delete
					' runs outside any transaction and outside the Try. If it throws, the
					' exception leaves this method, so the remaining memos and the later passes
					' are not processed and the caller receives the exception.
					DeleteChildRecordFromDB("linkedtxnret", creditMemo.TxnID)
				End If
			Next
		End If

		'CreditMemoLineRetList
		If gSupportSubTablesPopulate = True Then
			' Third pass, for line items, also gated by gSupportSubTablesPopulate. It follows the
			' same per-memo pattern of cancel check, delete, then inserts as the
			' linked-transaction pass.
			For Each CreditMemo As CreditMemo In _creditMemoList
				' Same gate as the linked pass: the Try, the cancel check and the transaction
				' exist only for memos with at least one plain line.
				If CreditMemo.creditMemoLineRetList.Count > 0 Then
					Try
						If gCancel = True Then
							RaiseEvent CancelEvent()
							Exit Sub
						End If

						'Delete all child records before sending to DB
						ExecMySQLTxnText("START TRANSACTION")
						' Clears this memo's stored lines by its TxnID before the fresh set is
						' inserted. The group pass later writes into this same table under keys of
						' its own.
						DeleteChildRecordFromDB("creditmemolineret", CreditMemo.TxnID)
						RaiseEvent StatusEvent("Sending to database: CreditMemoLineRet")
						Dim x As Long = 0
						' y counts only the memo's plain lines. Lines nested in groups sit in each
						' group's own list and are not included in this total.
						Dim y As Long = CreditMemo.creditMemoLineRetList.Count

						' Lines go in list order. The counter x only drives the progress event and
						' is never written to any column.
						For Each CreditMemoLineRet As CreditMemoLineRet In CreditMemo.creditMemoLineRetList
							x = x + 1
							RaiseEvent RecordEvent(x, y)

							sValueInsert = ""
							sValueBuild = ""
							sSQLBuild = "INSERT INTO creditmemolineret ( "
							commandMySQL = New MySqlCommand
							With commandMySQL
								.Parameters.Clear()

								' TxnLineID opens both lists without a comma; an empty one leaves a
								' leading "," that is trimmed when the lists are joined.
								If CreditMemoLineRet.TxnLineID <> "" Then
									' TxnLineID is the line's own id. If it is empty, the row is
									' inserted without it, and the first column that is present
									' carries the leading comma the join trims.
									.Parameters.AddWithValue("@TxnLineID", CreditMemoLineRet.TxnLineID)
									sValueInsert = sValueInsert & "TxnLineID"
									sValueBuild = sValueBuild & "@TxnLineID"
								End If
								If CreditMemoLineRet.ItemRef_ListID <> "" Then
									.Parameters.AddWithValue("@ItemRef_ListID", CreditMemoLineRet.ItemRef_ListID)
									sValueInsert = sValueInsert & ",ItemRef_ListID"
									sValueBuild = sValueBuild & ",@ItemRef_ListID"
								End If
								If CreditMemoLineRet.ItemRef_FullName <> "" Then
									.Parameters.AddWithValue("@ItemRef_FullName", CreditMemoLineRet.ItemRef_FullName)
									sValueInsert = sValueInsert & ",ItemRef_FullName"
									sValueBuild = sValueBuild & ",@ItemRef_FullName"
								End If
								If CreditMemoLineRet.Desc <> "" Then
									' The Desc property is stored in the column named Description.
									.Parameters.AddWithValue("@Description", CreditMemoLineRet.Desc)
									sValueInsert = sValueInsert & ",Description"
									sValueBuild = sValueBuild & ",@Description"
								End If
								If CreditMemoLineRet.Quantity <> "" Then
									' Quantity is parsed as a decimal, so fractional text such as
									' "2.5" is kept. Only the Int32 fields reject a fraction.
									.Parameters.AddWithValue("@Quantity", Convert.ToDecimal(CreditMemoLineRet.Quantity, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",Quantity"
									sValueBuild = sValueBuild & ",@Quantity"
								End If
								If CreditMemoLineRet.UnitOfMeasure <> "" Then
									.Parameters.AddWithValue("@UnitOfMeasure", CreditMemoLineRet.UnitOfMeasure)
									sValueInsert = sValueInsert & ",UnitOfMeasure"
									sValueBuild = sValueBuild & ",@UnitOfMeasure"
								End If
								If CreditMemoLineRet.OverrideUOMSetRef_ListID <> "" Then
									.Parameters.AddWithValue("@OverrideUOMSetRef_ListID", CreditMemoLineRet.OverrideUOMSetRef_ListID)
									sValueInsert = sValueInsert & ",OverrideUOMSetRef_ListID"
									sValueBuild = sValueBuild & ",@OverrideUOMSetRef_ListID"
								End If
								If CreditMemoLineRet.OverrideUOMSetRef_FullName <> "" Then
									.Parameters.AddWithValue("@OverrideUOMSetRef_FullName", CreditMemoLineRet.OverrideUOMSetRef_FullName)
									sValueInsert = sValueInsert & ",OverrideUOMSetRef_FullName"
									sValueBuild = sValueBuild & ",@OverrideUOMSetRef_FullName"
								End If
								If CreditMemoLineRet.Rate <> "" Then
									' Rate and RatePercent are separate columns. Each is written
									' only when its own text is non-empty, and neither is computed
									' from the other or from Amount.
									.Parameters.AddWithValue("@Rate", Convert.ToDecimal(CreditMemoLineRet.Rate, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",Rate"
									sValueBuild = sValueBuild & ",@Rate"
								End If
								If CreditMemoLineRet.RatePercent <> "" Then
									.Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(CreditMemoLineRet.RatePercent, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",RatePercent"
									sValueBuild = sValueBuild & ",@RatePercent"
								End If
								If CreditMemoLineRet.ClassRef_ListID <> "" Then
									.Parameters.AddWithValue("@ClassRef_ListID", CreditMemoLineRet.ClassRef_ListID)
									sValueInsert = sValueInsert & ",ClassRef_ListID"
									sValueBuild = sValueBuild & ",@ClassRef_ListID"
								End If
								If CreditMemoLineRet.ClassRef_FullName <> "" Then
									.Parameters.AddWithValue("@ClassRef_FullName", CreditMemoLineRet.ClassRef_FullName)
									sValueInsert = sValueInsert & ",ClassRef_FullName"
									sValueBuild = sValueBuild & ",@ClassRef_FullName"
								End If
								If CreditMemoLineRet.Amount <> "" Then
									' Amount and TaxAmount are stored as received. Nothing here
									' checks that Amount equals Quantity times Rate, or that
									' TaxAmount matches any tax rate.
									.Parameters.AddWithValue("@Amount", Convert.ToDecimal(CreditMemoLineRet.Amount, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",Amount"
									sValueBuild = sValueBuild & ",@Amount"
								End If
								If CreditMemoLineRet.TaxAmount <> "" Then
									.Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(CreditMemoLineRet.TaxAmount, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",TaxAmount"
									sValueBuild = sValueBuild & ",@TaxAmount"
								End If
								If CreditMemoLineRet.InvSiteRef_ListID <> "" Then
									' InvSiteRef and InvSiteLocRef are two reference pairs. As
									' with the header references, each side of each pair is tested
									' on its own.
									.Parameters.AddWithValue("@InvSiteRef_ListID", CreditMemoLineRet.InvSiteRef_ListID)
									sValueInsert = sValueInsert & ",InvSiteRef_ListID"
									sValueBuild = sValueBuild & ",@InvSiteRef_ListID"
								End If
								If CreditMemoLineRet.InvSiteRef_FullName <> "" Then
									.Parameters.AddWithValue("@InvSiteRef_FullName", CreditMemoLineRet.InvSiteRef_FullName)
									sValueInsert = sValueInsert & ",InvSiteRef_FullName"
									sValueBuild = sValueBuild & ",@InvSiteRef_FullName"
								End If
								If CreditMemoLineRet.InvSiteLocRef_ListID <> "" Then
									.Parameters.AddWithValue("@InvSiteLocRef_ListID", CreditMemoLineRet.InvSiteLocRef_ListID)
									sValueInsert = sValueInsert & ",InvSiteLocRef_ListID"
									sValueBuild = sValueBuild & ",@InvSiteLocRef_ListID"
								End If
								If CreditMemoLineRet.InvSiteLocRef_FullName <> "" Then
									.Parameters.AddWithValue("@InvSiteLocRef_FullName", CreditMemoLineRet.InvSiteLocRef_FullName)
									sValueInsert = sValueInsert & ",InvSiteLocRef_FullName"
									sValueBuild = sValueBuild & ",@InvSiteLocRef_FullName"
								End If
								If CreditMemoLineRet.SerialNumber <> "" Then
									' SerialNumber and LotNumber are bound as strings, so values
									' with leading zeros, such as "007", keep them.
									.Parameters.AddWithValue("@SerialNumber", CreditMemoLineRet.SerialNumber)
									sValueInsert = sValueInsert & ",SerialNumber"
									sValueBuild = sValueBuild & ",@SerialNumber"
								End If
								If CreditMemoLineRet.LotNumber <> "" Then
									.Parameters.AddWithValue("@LotNumber", CreditMemoLineRet.LotNumber)
									sValueInsert = sValueInsert & ",LotNumber"
									sValueBuild = sValueBuild & ",@LotNumber"
								End If
								If CreditMemoLineRet.ServiceDate <> "" Then
									.Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(CreditMemoLineRet.ServiceDate, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",ServiceDate"
									sValueBuild = sValueBuild & ",@ServiceDate"
								End If
								If CreditMemoLineRet.SalesTaxCodeRef_ListID <> "" Then
									.Parameters.AddWithValue("@SalesTaxCodeRef_ListID", CreditMemoLineRet.SalesTaxCodeRef_ListID)
									sValueInsert = sValueInsert & ",SalesTaxCodeRef_ListID"
									sValueBuild = sValueBuild & ",@SalesTaxCodeRef_ListID"
								End If
								If CreditMemoLineRet.SalesTaxCodeRef_FullName <> "" Then
									.Parameters.AddWithValue("@SalesTaxCodeRef_FullName", CreditMemoLineRet.SalesTaxCodeRef_FullName)
									sValueInsert = sValueInsert & ",SalesTaxCodeRef_FullName"
									sValueBuild = sValueBuild & ",@SalesTaxCodeRef_FullName"
								End If
								' Convert.ToBoolean accepts only "True" or "False" in any letter
								' case. Any other text throws and ends this memo's line pass here.
								If CreditMemoLineRet.IsTaxable <> "" Then
									.Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(CreditMemoLineRet.IsTaxable))
									sValueInsert = sValueInsert & ",IsTaxable"
									sValueBuild = sValueBuild & ",@IsTaxable"
								End If
								If CreditMemoLineRet.Other1 <> "" Then
									' Other1 and Other2 are free text columns stored unchanged
									' when non-empty.
									.Parameters.AddWithValue("@Other1", CreditMemoLineRet.Other1)
									sValueInsert = sValueInsert & ",Other1"
									sValueBuild = sValueBuild & ",@Other1"
								End If
								If CreditMemoLineRet.Other2 <> "" Then
									.Parameters.AddWithValue("@Other2", CreditMemoLineRet.Other2)
									sValueInsert = sValueInsert & ",Other2"
									sValueBuild = sValueBuild & ",@Other2"
								End If
								If CreditMemoLineRet.CCTII_CreditCardNumber <> "" Then
									' The card number is bound as a string, exactly as received.
									' Leading zeros and any spacing are kept, and no parse or
									' format test runs on it.
									.Parameters.AddWithValue("@CCTII_CreditCardNumber", CreditMemoLineRet.CCTII_CreditCardNumber)
									sValueInsert = sValueInsert & ",CCTII_CreditCardNumber"
									sValueBuild = sValueBuild & ",@CCTII_CreditCardNumber"
								End If
								If CreditMemoLineRet.CCTII_ExpirationMonth <> "" Then
									' Expiration month and year, result code, grouping code and
									' authorization stamp are all parsed with Int32.Parse. A
									' non-integer or out-of-range value in any of them throws and
									' ends this memo's line pass at that line.
									.Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(CreditMemoLineRet.CCTII_ExpirationMonth))
									sValueInsert = sValueInsert & ",CCTII_ExpirationMonth"
									sValueBuild = sValueBuild & ",@CCTII_ExpirationMonth"
								End If
								If CreditMemoLineRet.CCTII_ExpirationYear <> "" Then
									' The expiration year is an Int32 parsed from the text as
									' given. A two-digit year stays two digits; nothing here
									' expands it.
									.Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(CreditMemoLineRet.CCTII_ExpirationYear))
									sValueInsert = sValueInsert & ",CCTII_ExpirationYear"
									sValueBuild = sValueBuild & ",@CCTII_ExpirationYear"
								End If
								If CreditMemoLineRet.CCTII_NameOnCard <> "" Then
									.Parameters.AddWithValue("@CCTII_NameOnCard", CreditMemoLineRet.CCTII_NameOnCard)
									sValueInsert = sValueInsert & ",CCTII_NameOnCard"
									sValueBuild = sValueBuild & ",@CCTII_NameOnCard"
								End If
								If CreditMemoLineRet.CCTII_CreditCardAddress <> "" Then
									.Parameters.AddWithValue("@CCTII_CreditCardAddress", CreditMemoLineRet.CCTII_CreditCardAddress)
									sValueInsert = sValueInsert & ",CCTII_CreditCardAddress"
									sValueBuild = sValueBuild & ",@CCTII_CreditCardAddress"
								End If
								If CreditMemoLineRet.CCTII_CreditCardPostalCode <> "" Then
									.Parameters.AddWithValue("@CCTII_CreditCardPostalCode", CreditMemoLineRet.CCTII_CreditCardPostalCode)
									sValueInsert = sValueInsert & ",CCTII_CreditCardPostalCode"
									sValueBuild = sValueBuild & ",@CCTII_CreditCardPostalCode"
								End If
								If CreditMemoLineRet.CCTII_CommercialCardCode <> "" Then
									.Parameters.AddWithValue("@CCTII_CommercialCardCode", CreditMemoLineRet.CCTII_CommercialCardCode)
									sValueInsert = sValueInsert & ",CCTII_CommercialCardCode"
									sValueBuild = sValueBuild & ",@CCTII_CommercialCardCode"
								End If
								If CreditMemoLineRet.CCTII_TransactionMode <> "" Then
									.Parameters.AddWithValue("@CCTII_TransactionMode", CreditMemoLineRet.CCTII_TransactionMode)
									sValueInsert = sValueInsert & ",CCTII_TransactionMode"
									sValueBuild = sValueBuild & ",@CCTII_TransactionMode"
								End If
								If CreditMemoLineRet.CCTII_CreditCardTxnType <> "" Then
									.Parameters.AddWithValue("@CCTII_CreditCardTxnType", CreditMemoLineRet.CCTII_CreditCardTxnType)
									sValueInsert = sValueInsert & ",CCTII_CreditCardTxnType"
									sValueBuild = sValueBuild & ",@CCTII_CreditCardTxnType"
								End If
								If CreditMemoLineRet.CCTRI_ResultCode <> "" Then
									' ResultCode is numeric. ResultMessage, CreditCardTransID,
									' AuthorizationCode and the other result fields below are text
									' and cannot fail to parse.
									.Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(CreditMemoLineRet.CCTRI_ResultCode))
									sValueInsert = sValueInsert & ",CCTRI_ResultCode"
									sValueBuild = sValueBuild & ",@CCTRI_ResultCode"
								End If
								If CreditMemoLineRet.CCTRI_ResultMessage <> "" Then
									.Parameters.AddWithValue("@CCTRI_ResultMessage", CreditMemoLineRet.CCTRI_ResultMessage)
									sValueInsert = sValueInsert & ",CCTRI_ResultMessage"
									sValueBuild = sValueBuild & ",@CCTRI_ResultMessage"
								End If
								If CreditMemoLineRet.CCTRI_CreditCardTransID <> "" Then
									.Parameters.AddWithValue("@CCTRI_CreditCardTransID", CreditMemoLineRet.CCTRI_CreditCardTransID)
									sValueInsert = sValueInsert & ",CCTRI_CreditCardTransID"
									sValueBuild = sValueBuild & ",@CCTRI_CreditCardTransID"
								End If
								If CreditMemoLineRet.CCTRI_MerchantAccountNumber <> "" Then
									.Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", CreditMemoLineRet.CCTRI_MerchantAccountNumber)
									sValueInsert = sValueInsert & ",CCTRI_MerchantAccountNumber"
									sValueBuild = sValueBuild & ",@CCTRI_MerchantAccountNumber"
								End If
								If CreditMemoLineRet.CCTRI_AuthorizationCode <> "" Then
									.Parameters.AddWithValue("@CCTRI_AuthorizationCode", CreditMemoLineRet.CCTRI_AuthorizationCode)
									sValueInsert = sValueInsert & ",CCTRI_AuthorizationCode"
									sValueBuild = sValueBuild & ",@CCTRI_AuthorizationCode"
								End If
								If CreditMemoLineRet.CCTRI_AVSStreet <> "" Then
									.Parameters.AddWithValue("@CCTRI_AVSStreet", CreditMemoLineRet.CCTRI_AVSStreet)
									sValueInsert = sValueInsert & ",CCTRI_AVSStreet"
									sValueBuild = sValueBuild & ",@CCTRI_AVSStreet"
								End If
								If CreditMemoLineRet.CCTRI_AVSZip <> "" Then
									.Parameters.AddWithValue("@CCTRI_AVSZip", CreditMemoLineRet.CCTRI_AVSZip)
									sValueInsert = sValueInsert & ",CCTRI_AVSZip"
									sValueBuild = sValueBuild & ",@CCTRI_AVSZip"
								End If
								If CreditMemoLineRet.CCTRI_CardSecurityCodeMatch <> "" Then
									.Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", CreditMemoLineRet.CCTRI_CardSecurityCodeMatch)
									sValueInsert = sValueInsert & ",CCTRI_CardSecurityCodeMatch"
									sValueBuild = sValueBuild & ",@CCTRI_CardSecurityCodeMatch"
								End If
								If CreditMemoLineRet.CCTRI_ReconBatchID <> "" Then
									.Parameters.AddWithValue("@CCTRI_ReconBatchID", CreditMemoLineRet.CCTRI_ReconBatchID)
									sValueInsert = sValueInsert & ",CCTRI_ReconBatchID"
									sValueBuild = sValueBuild & ",@CCTRI_ReconBatchID"
								End If
								If CreditMemoLineRet.CCTRI_PaymentGroupingCode <> "" Then
									.Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(CreditMemoLineRet.CCTRI_PaymentGroupingCode))
									sValueInsert = sValueInsert & ",CCTRI_PaymentGroupingCode"
									sValueBuild = sValueBuild & ",@CCTRI_PaymentGroupingCode"
								End If
								If CreditMemoLineRet.CCTRI_PaymentStatus <> "" Then
									.Parameters.AddWithValue("@CCTRI_PaymentStatus", CreditMemoLineRet.CCTRI_PaymentStatus)
									sValueInsert = sValueInsert & ",CCTRI_PaymentStatus"
									sValueBuild = sValueBuild & ",@CCTRI_PaymentStatus"
								End If
								If CreditMemoLineRet.CCTRI_TxnAuthorizationTime <> "" Then
									' The authorization time is parsed with the invariant culture,
									' like every other date in this method. Unreadable text throws
									' and skips the rest of this memo's lines.
									.Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(CreditMemoLineRet.CCTRI_TxnAuthorizationTime, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",CCTRI_TxnAuthorizationTime"
									sValueBuild = sValueBuild & ",@CCTRI_TxnAuthorizationTime"
								End If
								If CreditMemoLineRet.CCTRI_TxnAuthorizationStamp <> "" Then
									' The stamp must fit in an Int32. Text above 2147483647 throws
									' OverflowException and ends this memo's line pass at this
									' line.
									.Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(CreditMemoLineRet.CCTRI_TxnAuthorizationStamp))
									sValueInsert = sValueInsert & ",CCTRI_TxnAuthorizationStamp"
									sValueBuild = sValueBuild & ",@CCTRI_TxnAuthorizationStamp"
								End If
								If CreditMemoLineRet.CCTRI_ClientTransID <> "" Then
									.Parameters.AddWithValue("@CCTRI_ClientTransID", CreditMemoLineRet.CCTRI_ClientTransID)
									sValueInsert = sValueInsert & ",CCTRI_ClientTransID"
									sValueBuild = sValueBuild & ",@CCTRI_ClientTransID"
								End If
								If CreditMemoLineRet.CustomField1 <> "" Then
									' Line custom fields use the same column names as the header's
									' CustomField1 to CustomField15, but in the line table. Each
									' is written only when non-empty.
									.Parameters.AddWithValue("@CustomField1", CreditMemoLineRet.CustomField1)
									sValueInsert = sValueInsert & ",CustomField1"
									sValueBuild = sValueBuild & ",@CustomField1"
								End If
								If CreditMemoLineRet.CustomField2 <> "" Then
									.Parameters.AddWithValue("@CustomField2", CreditMemoLineRet.CustomField2)
									sValueInsert = sValueInsert & ",CustomField2"
									sValueBuild = sValueBuild & ",@CustomField2"
								End If
								If CreditMemoLineRet.CustomField3 <> "" Then
									.Parameters.AddWithValue("@CustomField3", CreditMemoLineRet.CustomField3)
									sValueInsert = sValueInsert & ",CustomField3"
									sValueBuild = sValueBuild & ",@CustomField3"
								End If
								If CreditMemoLineRet.CustomField4 <> "" Then
									.Parameters.AddWithValue("@CustomField4", CreditMemoLineRet.CustomField4)
									sValueInsert = sValueInsert & ",CustomField4"
									sValueBuild = sValueBuild & ",@CustomField4"
								End If
								If CreditMemoLineRet.CustomField5 <> "" Then
									.Parameters.AddWithValue("@CustomField5", CreditMemoLineRet.CustomField5)
									sValueInsert = sValueInsert & ",CustomField5"
									sValueBuild = sValueBuild & ",@CustomField5"
								End If
								If CreditMemoLineRet.CustomField6 <> "" Then
									.Parameters.AddWithValue("@CustomField6", CreditMemoLineRet.CustomField6)
									sValueInsert = sValueInsert & ",CustomField6"
									sValueBuild = sValueBuild & ",@CustomField6"
								End If
								If CreditMemoLineRet.CustomField7 <> "" Then
									.Parameters.AddWithValue("@CustomField7", CreditMemoLineRet.CustomField7)
									sValueInsert = sValueInsert & ",CustomField7"
									sValueBuild = sValueBuild & ",@CustomField7"
								End If
								If CreditMemoLineRet.CustomField8 <> "" Then
									.Parameters.AddWithValue("@CustomField8", CreditMemoLineRet.CustomField8)
									sValueInsert = sValueInsert & ",CustomField8"
									sValueBuild = sValueBuild & ",@CustomField8"
								End If
								If CreditMemoLineRet.CustomField9 <> "" Then
									.Parameters.AddWithValue("@CustomField9", CreditMemoLineRet.CustomField9)
									sValueInsert = sValueInsert & ",CustomField9"
									sValueBuild = sValueBuild & ",@CustomField9"
								End If
								If CreditMemoLineRet.CustomField10 <> "" Then
									.Parameters.AddWithValue("@CustomField10", CreditMemoLineRet.CustomField10)
									sValueInsert = sValueInsert & ",CustomField10"
									sValueBuild = sValueBuild & ",@CustomField10"
								End If
								If CreditMemoLineRet.CustomField11 <> "" Then
									.Parameters.AddWithValue("@CustomField11", CreditMemoLineRet.CustomField11)
									sValueInsert = sValueInsert & ",CustomField11"
									sValueBuild = sValueBuild & ",@CustomField11"
								End If
								If CreditMemoLineRet.CustomField12 <> "" Then
									.Parameters.AddWithValue("@CustomField12", CreditMemoLineRet.CustomField12)
									sValueInsert = sValueInsert & ",CustomField12"
									sValueBuild = sValueBuild & ",@CustomField12"
								End If
								If CreditMemoLineRet.CustomField13 <> "" Then
									.Parameters.AddWithValue("@CustomField13", CreditMemoLineRet.CustomField13)
									sValueInsert = sValueInsert & ",CustomField13"
									sValueBuild = sValueBuild & ",@CustomField13"
								End If
								If CreditMemoLineRet.CustomField14 <> "" Then
									.Parameters.AddWithValue("@CustomField14", CreditMemoLineRet.CustomField14)
									sValueInsert = sValueInsert & ",CustomField14"
									sValueBuild = sValueBuild & ",@CustomField14"
								End If
								If CreditMemoLineRet.CustomField15 <> "" Then
									.Parameters.AddWithValue("@CustomField15", CreditMemoLineRet.CustomField15)
									sValueInsert = sValueInsert & ",CustomField15"
									sValueBuild = sValueBuild & ",@CustomField15"
								End If
								If CreditMemoLineRet.PARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@PARENT_IDKEY", CreditMemoLineRet.PARENT_IDKEY)
									sValueInsert = sValueInsert & ",PARENT_IDKEY"
									sValueBuild = sValueBuild & ",@PARENT_IDKEY"
								End If
								' PARENT_IDKEY and GroupPARENT_IDKEY are written exactly as they
								' arrive on the line. Nothing in this method fills them from the
								' memo or the group.
								If CreditMemoLineRet.GroupPARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@GroupPARENT_IDKEY", CreditMemoLineRet.GroupPARENT_IDKEY)
									sValueInsert = sValueInsert & ",GroupPARENT_IDKEY"
									sValueBuild = sValueBuild & ",@GroupPARENT_IDKEY"
								End If
								If CStr(CreditMemoLineRet.SeqNum) <> "" Then
									' SeqNum is the last column. On a line with every other field
									' empty it opens both lists, and its comma is trimmed in the
									' join.
									.Parameters.AddWithValue("@SeqNum", Int32.Parse(CreditMemoLineRet.SeqNum))
									sValueInsert = sValueInsert & ",SeqNum"
									sValueBuild = sValueBuild & ",@SeqNum"
								End If
								' Example: a line with only TxnLineID, Amount and SeqNum set gives
								' "INSERT INTO creditmemolineret ( TxnLineID,Amount,SeqNum )
								' VALUES ( @TxnLineID,@Amount,@SeqNum )".
								sSQLBuild = sSQLBuild & sValueInsert.TrimStart(","c) & " ) VALUES ( " & sValueBuild.TrimStart(","c) & " )"
								.Connection = oConnMySQL
								.CommandType = CommandType.Text
								.CommandText = sSQLBuild
							End With
							' Each line is its own INSERT, so a memo with n plain lines makes n
							' separate statements inside the one transaction.
							commandMySQL.ExecuteNonQuery()
							commandMySQL.Dispose()
						Next
						' Commits the delete and all plain lines of this memo together. The group
						' pass runs later, in its own transaction per memo.
						ExecMySQLTxnText("COMMIT")
					Catch ex As Exception
						If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
						RollbackMySQLTxn()
						' A failure on any line stops this memo's remaining lines. Lines already
						' inserted, and the delete before them, are rolled back.
						glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & CreditMemo.TxnID & ". " & sSQLBuild & " " & ex.Message, gMyName, False)
						NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "", Nothing)
					End Try
				Else
					' As in the linked pass, a memo with no plain lines has its stored lines
					' removed outside the Try. A failure here leaves the method and skips the
					' group pass.
					DeleteChildRecordFromDB("creditmemolineret", CreditMemo.TxnID)
				End If
			Next
		End If

		'CreditMemoLineGroupRetList
		If gSupportSubTablesPopulate = True Then
			' Fourth pass: each group row goes into creditmemolinegroupret, and right after it the
			' lines nested in that group go into creditmemolineret. The line table therefore
			' receives rows from both this pass and the one above.
			For Each CreditMemo As CreditMemo In _creditMemoList
				' Only the group list is tested. A memo with no groups takes the Else, even if its
				' plain lines were written by the pass above.
				If CreditMemo.creditMemoLineGroupRetList.Count > 0 Then
					Try
						If gCancel = True Then
							RaiseEvent CancelEvent()
							Exit Sub
						End If

						'Delete all child records before sending to DB
						ExecMySQLTxnText("START TRANSACTION")
						' Group rows are cleared by the memo's TxnID, while their nested lines are
						' cleared later by each group's TxnLineID. The two deletes use different
						' keys.
						DeleteChildRecordFromDB("creditmemolinegroupret", CreditMemo.TxnID)
						RaiseEvent StatusEvent("Sending to database: CreditMemoLineGroupRet")
						' x and y count groups only; the nested lines below raise no progress
						' event of their own.
						Dim x As Long = 0
						Dim y As Long = CreditMemo.creditMemoLineGroupRetList.Count

						For Each CreditMemoLineGroupRet As CreditMemoLineGroupRet In CreditMemo.creditMemoLineGroupRetList
							x = x + 1
							RaiseEvent RecordEvent(x, y)

							sValueInsert = ""
							sValueBuild = ""
							sSQLBuild = "INSERT INTO creditmemolinegroupret ( "
							commandMySQL = New MySqlCommand
							With commandMySQL
								.Parameters.Clear()

								' TxnLineID opens both lists without a comma. The same value is used
								' below as the key for clearing the group's nested lines.
								If CreditMemoLineGroupRet.TxnLineID <> "" Then
									.Parameters.AddWithValue("@TxnLineID", CreditMemoLineGroupRet.TxnLineID)
									sValueInsert = sValueInsert & "TxnLineID"
									sValueBuild = sValueBuild & "@TxnLineID"
								End If
								If CreditMemoLineGroupRet.ItemGroupRef_ListID <> "" Then
									' ItemGroupRef is a ListID and FullName pair, each written
									' only when its own text is non-empty.
									.Parameters.AddWithValue("@ItemGroupRef_ListID", CreditMemoLineGroupRet.ItemGroupRef_ListID)
									sValueInsert = sValueInsert & ",ItemGroupRef_ListID"
									sValueBuild = sValueBuild & ",@ItemGroupRef_ListID"
								End If
								If CreditMemoLineGroupRet.ItemGroupRef_FullName <> "" Then
									.Parameters.AddWithValue("@ItemGroupRef_FullName", CreditMemoLineGroupRet.ItemGroupRef_FullName)
									sValueInsert = sValueInsert & ",ItemGroupRef_FullName"
									sValueBuild = sValueBuild & ",@ItemGroupRef_FullName"
								End If
								If CreditMemoLineGroupRet.Desc <> "" Then
									' As for plain lines, Desc is stored in the column named
									' Description.
									.Parameters.AddWithValue("@Description", CreditMemoLineGroupRet.Desc)
									sValueInsert = sValueInsert & ",Description"
									sValueBuild = sValueBuild & ",@Description"
								End If
								If CreditMemoLineGroupRet.Quantity <> "" Then
									' Quantity and TotalAmount are parsed as Decimal with the
									' invariant culture.
									.Parameters.AddWithValue("@Quantity", Convert.ToDecimal(CreditMemoLineGroupRet.Quantity, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",Quantity"
									sValueBuild = sValueBuild & ",@Quantity"
								End If
								If CreditMemoLineGroupRet.IsPrintItemsInGroup <> "" Then
									' Only "True" or "False" in any letter case is accepted here.
									' Any other text throws and skips the rest of this memo's
									' groups.
									.Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(CreditMemoLineGroupRet.IsPrintItemsInGroup))
									sValueInsert = sValueInsert & ",IsPrintItemsInGroup"
									sValueBuild = sValueBuild & ",@IsPrintItemsInGroup"
								End If
								If CreditMemoLineGroupRet.TotalAmount <> "" Then
									' A group's TotalAmount is stored as received. It is not
									' summed from the group's nested lines here.
									.Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(CreditMemoLineGroupRet.TotalAmount, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",TotalAmount"
									sValueBuild = sValueBuild & ",@TotalAmount"
								End If
								If CreditMemoLineGroupRet.ServiceDate <> "" Then
									.Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(CreditMemoLineGroupRet.ServiceDate, CultureInfo.InvariantCulture))
									sValueInsert = sValueInsert & ",ServiceDate"
									sValueBuild = sValueBuild & ",@ServiceDate"
								End If
								If CreditMemoLineGroupRet.OverrideUOMSetRef_ListID <> "" Then
									' OverrideUOMSetRef and UnitOfMeasure are text columns,
									' written as in the line pass.
									.Parameters.AddWithValue("@OverrideUOMSetRef_ListID", CreditMemoLineGroupRet.OverrideUOMSetRef_ListID)
									sValueInsert = sValueInsert & ",OverrideUOMSetRef_ListID"
									sValueBuild = sValueBuild & ",@OverrideUOMSetRef_ListID"
								End If
								If CreditMemoLineGroupRet.OverrideUOMSetRef_FullName <> "" Then
									.Parameters.AddWithValue("@OverrideUOMSetRef_FullName", CreditMemoLineGroupRet.OverrideUOMSetRef_FullName)
									sValueInsert = sValueInsert & ",OverrideUOMSetRef_FullName"
									sValueBuild = sValueBuild & ",@OverrideUOMSetRef_FullName"
								End If
								If CreditMemoLineGroupRet.UnitOfMeasure <> "" Then
									.Parameters.AddWithValue("@UnitOfMeasure", CreditMemoLineGroupRet.UnitOfMeasure)
									sValueInsert = sValueInsert & ",UnitOfMeasure"
									sValueBuild = sValueBuild & ",@UnitOfMeasure"
								End If
								If CreditMemoLineGroupRet.CustomField1 <> "" Then
									' Group custom fields use the same fifteen column names as the
									' header and the lines, each set in its own table.
									.Parameters.AddWithValue("@CustomField1", CreditMemoLineGroupRet.CustomField1)
									sValueInsert = sValueInsert & ",CustomField1"
									sValueBuild = sValueBuild & ",@CustomField1"
								End If
								If CreditMemoLineGroupRet.CustomField2 <> "" Then
									.Parameters.AddWithValue("@CustomField2", CreditMemoLineGroupRet.CustomField2)
									sValueInsert = sValueInsert & ",CustomField2"
									sValueBuild = sValueBuild & ",@CustomField2"
								End If
								If CreditMemoLineGroupRet.CustomField3 <> "" Then
									.Parameters.AddWithValue("@CustomField3", CreditMemoLineGroupRet.CustomField3)
									sValueInsert = sValueInsert & ",CustomField3"
									sValueBuild = sValueBuild & ",@CustomField3"
								End If
								If CreditMemoLineGroupRet.CustomField4 <> "" Then
									.Parameters.AddWithValue("@CustomField4", CreditMemoLineGroupRet.CustomField4)
									sValueInsert = sValueInsert & ",CustomField4"
									sValueBuild = sValueBuild & ",@CustomField4"
								End If
								If CreditMemoLineGroupRet.CustomField5 <> "" Then
									.Parameters.AddWithValue("@CustomField5", CreditMemoLineGroupRet.CustomField5)
									sValueInsert = sValueInsert & ",CustomField5"
									sValueBuild = sValueBuild & ",@CustomField5"
								End If
								If CreditMemoLineGroupRet.CustomField6 <> "" Then
									.Parameters.AddWithValue("@CustomField6", CreditMemoLineGroupRet.CustomField6)
									sValueInsert = sValueInsert & ",CustomField6"
									sValueBuild = sValueBuild & ",@CustomField6"
								End If
								If CreditMemoLineGroupRet.CustomField7 <> "" Then
									.Parameters.AddWithValue("@CustomField7", CreditMemoLineGroupRet.CustomField7)
									sValueInsert = sValueInsert & ",CustomField7"
									sValueBuild = sValueBuild & ",@CustomField7"
								End If
								If CreditMemoLineGroupRet.CustomField8 <> "" Then
									.Parameters.AddWithValue("@CustomField8", CreditMemoLineGroupRet.CustomField8)
									sValueInsert = sValueInsert & ",CustomField8"
									sValueBuild = sValueBuild & ",@CustomField8"
								End If
								If CreditMemoLineGroupRet.CustomField9 <> "" Then
									.Parameters.AddWithValue("@CustomField9", CreditMemoLineGroupRet.CustomField9)
									sValueInsert = sValueInsert & ",CustomField9"
									sValueBuild = sValueBuild & ",@CustomField9"
								End If
								If CreditMemoLineGroupRet.CustomField10 <> "" Then
									.Parameters.AddWithValue("@CustomField10", CreditMemoLineGroupRet.CustomField10)
									sValueInsert = sValueInsert & ",CustomField10"
									sValueBuild = sValueBuild & ",@CustomField10"
								End If
								If CreditMemoLineGroupRet.CustomField11 <> "" Then
									.Parameters.AddWithValue("@CustomField11", CreditMemoLineGroupRet.CustomField11)
									sValueInsert = sValueInsert & ",CustomField11"
									sValueBuild = sValueBuild & ",@CustomField11"
								End If
								If CreditMemoLineGroupRet.CustomField12 <> "" Then
									.Parameters.AddWithValue("@CustomField12", CreditMemoLineGroupRet.CustomField12)
									sValueInsert = sValueInsert & ",CustomField12"
									sValueBuild = sValueBuild & ",@CustomField12"
								End If
								If CreditMemoLineGroupRet.CustomField13 <> "" Then
									.Parameters.AddWithValue("@CustomField13", CreditMemoLineGroupRet.CustomField13)
									sValueInsert = sValueInsert & ",CustomField13"
									sValueBuild = sValueBuild & ",@CustomField13"
								End If
								If CreditMemoLineGroupRet.CustomField14 <> "" Then
									.Parameters.AddWithValue("@CustomField14", CreditMemoLineGroupRet.CustomField14)
									sValueInsert = sValueInsert & ",CustomField14"
									sValueBuild = sValueBuild & ",@CustomField14"
								End If
								If CreditMemoLineGroupRet.CustomField15 <> "" Then
									.Parameters.AddWithValue("@CustomField15", CreditMemoLineGroupRet.CustomField15)
									sValueInsert = sValueInsert & ",CustomField15"
									sValueBuild = sValueBuild & ",@CustomField15"
								End If
								If CreditMemoLineGroupRet.PARENT_IDKEY <> "" Then
									' The group's PARENT_IDKEY and GroupPARENT_IDKEY are written
									' as received. Nothing here links them to the memo's TxnID or
									' fills them in when empty.
									.Parameters.AddWithValue("@PARENT_IDKEY", CreditMemoLineGroupRet.PARENT_IDKEY)
									sValueInsert = sValueInsert & ",PARENT_IDKEY"
									sValueBuild = sValueBuild & ",@PARENT_IDKEY"
								End If
								If CreditMemoLineGroupRet.GroupPARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@GroupPARENT_IDKEY", CreditMemoLineGroupRet.GroupPARENT_IDKEY)
									sValueInsert = sValueInsert & ",GroupPARENT_IDKEY"
									sValueBuild = sValueBuild & ",@GroupPARENT_IDKEY"
								End If
								' Same rule as the other SeqNum fields: the text must be a whole
								' number within the Int32 range.
								If CStr(CreditMemoLineGroupRet.SeqNum) <> "" Then
									.Parameters.AddWithValue("@SeqNum", Int32.Parse(CreditMemoLineGroupRet.SeqNum))
									sValueInsert = sValueInsert & ",SeqNum"
									sValueBuild = sValueBuild & ",@SeqNum"
								End If
								' Example: a group with TxnLineID, ItemGroupRef_FullName and
								' TotalAmount set gives "INSERT INTO creditmemolinegroupret (
								' TxnLineID,ItemGroupRef_FullName,TotalAmount ) VALUES (
								' @TxnLineID,@ItemGroupRef_FullName,@TotalAmount )".
								sSQLBuild = sSQLBuild & sValueInsert.TrimStart(","c) & " ) VALUES ( " & sValueBuild.TrimStart(","c) & " )"
								.Connection = oConnMySQL
								.CommandType = CommandType.Text
								.CommandText = sSQLBuild
							End With
							' The group row goes in before its nested lines are touched. A failure
							' in any nested line reaches the same Catch as a failure on this group
							' row.
							commandMySQL.ExecuteNonQuery()
							commandMySQL.Dispose()

							' The nested lines of a group are cleared using the group's TxnLineID
							' as the key, not the memo's TxnID, and only after the group row has
							' been inserted. This pass runs after the line-item pass, so for a
							' memo with both plain and grouped lines, that pass's delete and
							' inserts have already run before these rows are written.
							DeleteChildRecordFromDB("creditmemolineret", CreditMemoLineGroupRet.TxnLineID)
							' Nested lines use the same column mapping as the line-item pass
							' above, including Desc stored as Description and the fields parsed
							' with Int32.Parse. A change to one mapping needs the same change in
							' the other.
							For Each CreditMemoLineRet As CreditMemoLineRet In CreditMemoLineGroupRet.creditMemoLineRetList
								' Builders are reset for each nested line. sSQLBuild now switches
								' from the group table to the line table, so the Catch logs
								' whichever table's statement was built last.
								sValueInsert = ""
								sValueBuild = ""
								sSQLBuild = "INSERT INTO creditmemolineret ( "
								commandMySQL = New MySqlCommand
								With commandMySQL
									.Parameters.Clear()

									If CreditMemoLineRet.TxnLineID <> "" Then
										' The nested line's own TxnLineID goes into this column,
										' not the group's. The group's TxnLineID is used only by
										' the delete above.
										.Parameters.AddWithValue("@TxnLineID", CreditMemoLineRet.TxnLineID)
										sValueInsert = sValueInsert & "TxnLineID"
										sValueBuild = sValueBuild & "@TxnLineID"
									End If
									If CreditMemoLineRet.ItemRef_ListID <> "" Then
										.Parameters.AddWithValue("@ItemRef_ListID", CreditMemoLineRet.ItemRef_ListID)
										sValueInsert = sValueInsert & ",ItemRef_ListID"
										sValueBuild = sValueBuild & ",@ItemRef_ListID"
									End If
									If CreditMemoLineRet.ItemRef_FullName <> "" Then
										.Parameters.AddWithValue("@ItemRef_FullName", CreditMemoLineRet.ItemRef_FullName)
										sValueInsert = sValueInsert & ",ItemRef_FullName"
										sValueBuild = sValueBuild & ",@ItemRef_FullName"
									End If
									If CreditMemoLineRet.Desc <> "" Then
										.Parameters.AddWithValue("@Description", CreditMemoLineRet.Desc)
										sValueInsert = sValueInsert & ",Description"
										sValueBuild = sValueBuild & ",@Description"
									End If
									If CreditMemoLineRet.Quantity <> "" Then
										.Parameters.AddWithValue("@Quantity", Convert.ToDecimal(CreditMemoLineRet.Quantity, CultureInfo.InvariantCulture))
										sValueInsert = sValueInsert & ",Quantity"
										sValueBuild = sValueBuild & ",@Quantity"
									End If
									If CreditMemoLineRet.UnitOfMeasure <> "" Then
										.Parameters.AddWithValue("@UnitOfMeasure", CreditMemoLineRet.UnitOfMeasure)
										sValueInsert = sValueInsert & ",UnitOfMeasure"
										sValueBuild = sValueBuild & ",@UnitOfMeasure"
									End If
									If CreditMemoLineRet.OverrideUOMSetRef_ListID <> "" Then
										.Parameters.AddWithValue("@OverrideUOMSetRef_ListID", CreditMemoLineRet.OverrideUOMSetRef_ListID)
										sValueInsert = sValueInsert & ",OverrideUOMSetRef_ListID"
										sValueBuild = sValueBuild & ",@OverrideUOMSetRef_ListID"
									End If
									If CreditMemoLineRet.OverrideUOMSetRef_FullName <> "" Then
										.Parameters.AddWithValue("@OverrideUOMSetRef_FullName", CreditMemoLineRet.OverrideUOMSetRef_FullName)
										sValueInsert = sValueInsert & ",OverrideUOMSetRef_FullName"
										sValueBuild = sValueBuild & ",@OverrideUOMSetRef_FullName"
									End If
									If CreditMemoLineRet.Rate <> "" Then
										.Parameters.AddWithValue("@Rate", Convert.ToDecimal(CreditMemoLineRet.Rate, CultureInfo.InvariantCulture))
										sValueInsert = sValueInsert & ",Rate"
										sValueBuild = sValueBuild & ",@Rate"
									End If
									If CreditMemoLineRet.RatePercent <> "" Then
										.Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(CreditMemoLineRet.RatePercent, CultureInfo.InvariantCulture))
										sValueInsert = sValueInsert & ",RatePercent"
										sValueBuild = sValueBuild & ",@RatePercent"
									End If
									If CreditMemoLineRet.ClassRef_ListID <> "" Then
										.Parameters.AddWithValue("@ClassRef_ListID", CreditMemoLineRet.ClassRef_ListID)
										sValueInsert = sValueInsert & ",ClassRef_ListID"
										sValueBuild = sValueBuild & ",@ClassRef_ListID"
									End If
									If CreditMemoLineRet.ClassRef_FullName <> "" Then
										.Parameters.AddWithValue("@ClassRef_FullName", CreditMemoLineRet.ClassRef_FullName)
										sValueInsert = sValueInsert & ",ClassRef_FullName"
										sValueBuild = sValueBuild & ",@ClassRef_FullName"
									End If
									If CreditMemoLineRet.Amount <> "" Then
										' Nested line amounts are parsed exactly like plain line
										' amounts. The group's TotalAmount plays no part in them.
										.Parameters.AddWithValue("@Amount", Convert.ToDecimal(CreditMemoLineRet.Amount, CultureInfo.InvariantCulture))
										sValueInsert = sValueInsert & ",Amount"
										sValueBuild = sValueBuild & ",@Amount"
									End If
									If CreditMemoLineRet.TaxAmount <> "" Then
										.Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(CreditMemoLineRet.TaxAmount, CultureInfo.InvariantCulture))
										sValueInsert = sValueInsert & ",TaxAmount"
										sValueBuild = sValueBuild & ",@TaxAmount"
									End If
									If CreditMemoLineRet.InvSiteRef_ListID <> "" Then
										.Parameters.AddWithValue("@InvSiteRef_ListID", CreditMemoLineRet.InvSiteRef_ListID)
										sValueInsert = sValueInsert & ",InvSiteRef_ListID"
										sValueBuild = sValueBuild & ",@InvSiteRef_ListID"
									End If
									If CreditMemoLineRet.InvSiteRef_FullName <> "" Then
										.Parameters.AddWithValue("@InvSiteRef_FullName", CreditMemoLineRet.InvSiteRef_FullName)
										sValueInsert = sValueInsert & ",InvSiteRef_FullName"
										sValueBuild = sValueBuild & ",@InvSiteRef_FullName"
									End If
									If CreditMemoLineRet.InvSiteLocRef_ListID <> "" Then
										.Parameters.AddWithValue("@InvSiteLocRef_ListID", CreditMemoLineRet.InvSiteLocRef_ListID)
										sValueInsert = sValueInsert & ",InvSiteLocRef_ListID"
										sValueBuild = sValueBuild & ",@InvSiteLocRef_ListID"
									End If
									If CreditMemoLineRet.InvSiteLocRef_FullName <> "" Then
										.Parameters.AddWithValue("@InvSiteLocRef_FullName", CreditMemoLineRet.InvSiteLocRef_FullName)
										sValueInsert = sValueInsert & ",InvSiteLocRef_FullName"
										sValueBuild = sValueBuild & ",@InvSiteLocRef_FullName"
									End If
									If CreditMemoLineRet.SerialNumber <> "" Then
										.Parameters.AddWithValue("@SerialNumber", CreditMemoLineRet.SerialNumber)
										sValueInsert = sValueInsert & ",SerialNumber"
										sValueBuild = sValueBuild & ",@SerialNumber"
									End If
									If CreditMemoLineRet.LotNumber <> "" Then
										.Parameters.AddWithValue("@LotNumber", CreditMemoLineRet.LotNumber)
										sValueInsert = sValueInsert & ",LotNumber"
										sValueBuild = sValueBuild & ",@LotNumber"
									End If
									If CreditMemoLineRet.ServiceDate <> "" Then
										.Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(CreditMemoLineRet.ServiceDate, CultureInfo.InvariantCulture))
										sValueInsert = sValueInsert & ",ServiceDate"
										sValueBuild = sValueBuild & ",@ServiceDate"
									End If
									If CreditMemoLineRet.SalesTaxCodeRef_ListID <> "" Then
										.Parameters.AddWithValue("@SalesTaxCodeRef_ListID", CreditMemoLineRet.SalesTaxCodeRef_ListID)
										sValueInsert = sValueInsert & ",SalesTaxCodeRef_ListID"
										sValueBuild = sValueBuild & ",@SalesTaxCodeRef_ListID"
									End If
									If CreditMemoLineRet.SalesTaxCodeRef_FullName <> "" Then
										.Parameters.AddWithValue("@SalesTaxCodeRef_FullName", CreditMemoLineRet.SalesTaxCodeRef_FullName)
										sValueInsert = sValueInsert & ",SalesTaxCodeRef_FullName"
										sValueBuild = sValueBuild & ",@SalesTaxCodeRef_FullName"
									End If
									If CreditMemoLineRet.IsTaxable <> "" Then
										' Same IsTaxable rule as for plain lines: only "True" or
										' "False" text, in any letter case, is accepted.
										.Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(CreditMemoLineRet.IsTaxable))
										sValueInsert = sValueInsert & ",IsTaxable"
										sValueBuild = sValueBuild & ",@IsTaxable"
									End If
									If CreditMemoLineRet.Other1 <> "" Then
										.Parameters.AddWithValue("@Other1", CreditMemoLineRet.Other1)
										sValueInsert = sValueInsert & ",Other1"
										sValueBuild = sValueBuild & ",@Other1"
									End If
									If CreditMemoLineRet.Other2 <> "" Then
										.Parameters.AddWithValue("@Other2", CreditMemoLineRet.Other2)
										sValueInsert = sValueInsert & ",Other2"
										sValueBuild = sValueBuild & ",@Other2"
									End If
									If CreditMemoLineRet.CCTII_CreditCardNumber <> "" Then
										.Parameters.AddWithValue("@CCTII_CreditCardNumber", CreditMemoLineRet.CCTII_CreditCardNumber)
										sValueInsert = sValueInsert & ",CCTII_CreditCardNumber"
										sValueBuild = sValueBuild & ",@CCTII_CreditCardNumber"
									End If
									If CreditMemoLineRet.CCTII_ExpirationMonth <> "" Then
										.Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(CreditMemoLineRet.CCTII_ExpirationMonth))
										sValueInsert = sValueInsert & ",CCTII_ExpirationMonth"
										sValueBuild = sValueBuild & ",@CCTII_ExpirationMonth"
									End If
									If CreditMemoLineRet.CCTII_ExpirationYear <> "" Then
										.Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(CreditMemoLineRet.CCTII_ExpirationYear))
										sValueInsert = sValueInsert & ",CCTII_ExpirationYear"
										sValueBuild = sValueBuild & ",@CCTII_ExpirationYear"
									End If
									If CreditMemoLineRet.CCTII_NameOnCard <> "" Then
										.Parameters.AddWithValue("@CCTII_NameOnCard", CreditMemoLineRet.CCTII_NameOnCard)
										sValueInsert = sValueInsert & ",CCTII_NameOnCard"
										sValueBuild = sValueBuild & ",@CCTII_NameOnCard"
									End If
									If CreditMemoLineRet.CCTII_CreditCardAddress <> "" Then
										.Parameters.AddWithValue("@CCTII_CreditCardAddress", CreditMemoLineRet.CCTII_CreditCardAddress)
										sValueInsert = sValueInsert & ",CCTII_CreditCardAddress"
										sValueBuild = sValueBuild & ",@CCTII_CreditCardAddress"
									End If
									If CreditMemoLineRet.CCTII_CreditCardPostalCode <> "" Then
										.Parameters.AddWithValue("@CCTII_CreditCardPostalCode", CreditMemoLineRet.CCTII_CreditCardPostalCode)
										sValueInsert = sValueInsert & ",CCTII_CreditCardPostalCode"
										sValueBuild = sValueBuild & ",@CCTII_CreditCardPostalCode"
									End If
									If CreditMemoLineRet.CCTII_CommercialCardCode <> "" Then
										.Parameters.AddWithValue("@CCTII_CommercialCardCode", CreditMemoLineRet.CCTII_CommercialCardCode)
										sValueInsert = sValueInsert & ",CCTII_CommercialCardCode"
										sValueBuild = sValueBuild & ",@CCTII_CommercialCardCode"
									End If
									If CreditMemoLineRet.CCTII_TransactionMode <> "" Then
										.Parameters.AddWithValue("@CCTII_TransactionMode", CreditMemoLineRet.CCTII_TransactionMode)
										sValueInsert = sValueInsert & ",CCTII_TransactionMode"
										sValueBuild = sValueBuild & ",@CCTII_TransactionMode"
									End If
									If CreditMemoLineRet.CCTII_CreditCardTxnType <> "" Then
										.Parameters.AddWithValue("@CCTII_CreditCardTxnType", CreditMemoLineRet.CCTII_CreditCardTxnType)
										sValueInsert = sValueInsert & ",CCTII_CreditCardTxnType"
										sValueBuild = sValueBuild & ",@CCTII_CreditCardTxnType"
									End If
									If CreditMemoLineRet.CCTRI_ResultCode <> "" Then
										.Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(CreditMemoLineRet.CCTRI_ResultCode))
										sValueInsert = sValueInsert & ",CCTRI_ResultCode"
										sValueBuild = sValueBuild & ",@CCTRI_ResultCode"
									End If
									If CreditMemoLineRet.CCTRI_ResultMessage <> "" Then
										.Parameters.AddWithValue("@CCTRI_ResultMessage", CreditMemoLineRet.CCTRI_ResultMessage)
										sValueInsert = sValueInsert & ",CCTRI_ResultMessage"
										sValueBuild = sValueBuild & ",@CCTRI_ResultMessage"
									End If
									If CreditMemoLineRet.CCTRI_CreditCardTransID <> "" Then
										.Parameters.AddWithValue("@CCTRI_CreditCardTransID", CreditMemoLineRet.CCTRI_CreditCardTransID)
										sValueInsert = sValueInsert & ",CCTRI_CreditCardTransID"
										sValueBuild = sValueBuild & ",@CCTRI_CreditCardTransID"
									End If
									If CreditMemoLineRet.CCTRI_MerchantAccountNumber <> "" Then
										.Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", CreditMemoLineRet.CCTRI_MerchantAccountNumber)
										sValueInsert = sValueInsert & ",CCTRI_MerchantAccountNumber"
										sValueBuild = sValueBuild & ",@CCTRI_MerchantAccountNumber"
									End If
									If CreditMemoLineRet.CCTRI_AuthorizationCode <> "" Then
										.Parameters.AddWithValue("@CCTRI_AuthorizationCode", CreditMemoLineRet.CCTRI_AuthorizationCode)
										sValueInsert = sValueInsert & ",CCTRI_AuthorizationCode"
										sValueBuild = sValueBuild & ",@CCTRI_AuthorizationCode"
									End If
									If CreditMemoLineRet.CCTRI_AVSStreet <> "" Then
										.Parameters.AddWithValue("@CCTRI_AVSStreet", CreditMemoLineRet.CCTRI_AVSStreet)
										sValueInsert = sValueInsert & ",CCTRI_AVSStreet"
										sValueBuild = sValueBuild & ",@CCTRI_AVSStreet"
									End If
									If CreditMemoLineRet.CCTRI_AVSZip <> "" Then
										.Parameters.AddWithValue("@CCTRI_AVSZip", CreditMemoLineRet.CCTRI_AVSZip)
										sValueInsert = sValueInsert & ",CCTRI_AVSZip"
										sValueBuild = sValueBuild & ",@CCTRI_AVSZip"
									End If
									If CreditMemoLineRet.CCTRI_CardSecurityCodeMatch <> "" Then
										.Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", CreditMemoLineRet.CCTRI_CardSecurityCodeMatch)
										sValueInsert = sValueInsert & ",CCTRI_CardSecurityCodeMatch"
										sValueBuild = sValueBuild & ",@CCTRI_CardSecurityCodeMatch"
									End If
									If CreditMemoLineRet.CCTRI_ReconBatchID <> "" Then
										.Parameters.AddWithValue("@CCTRI_ReconBatchID", CreditMemoLineRet.CCTRI_ReconBatchID)
										sValueInsert = sValueInsert & ",CCTRI_ReconBatchID"
										sValueBuild = sValueBuild & ",@CCTRI_ReconBatchID"
									End If
									If CreditMemoLineRet.CCTRI_PaymentGroupingCode <> "" Then
										.Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(CreditMemoLineRet.CCTRI_PaymentGroupingCode))
										sValueInsert = sValueInsert & ",CCTRI_PaymentGroupingCode"
										sValueBuild = sValueBuild & ",@CCTRI_PaymentGroupingCode"
									End If
									If CreditMemoLineRet.CCTRI_PaymentStatus <> "" Then
										.Parameters.AddWithValue("@CCTRI_PaymentStatus", CreditMemoLineRet.CCTRI_PaymentStatus)
										sValueInsert = sValueInsert & ",CCTRI_PaymentStatus"
										sValueBuild = sValueBuild & ",@CCTRI_PaymentStatus"
									End If
									If CreditMemoLineRet.CCTRI_TxnAuthorizationTime <> "" Then
										.Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(CreditMemoLineRet.CCTRI_TxnAuthorizationTime, CultureInfo.InvariantCulture))
										sValueInsert = sValueInsert & ",CCTRI_TxnAuthorizationTime"
										sValueBuild = sValueBuild & ",@CCTRI_TxnAuthorizationTime"
									End If
									If CreditMemoLineRet.CCTRI_TxnAuthorizationStamp <> "" Then
										' Same Int32 limit as the stamp on plain lines. An
										' overflow here sends the whole memo to the Catch, so
										' every group of this memo is affected, not just this
										' line.
										.Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(CreditMemoLineRet.CCTRI_TxnAuthorizationStamp))
										sValueInsert = sValueInsert & ",CCTRI_TxnAuthorizationStamp"
										sValueBuild = sValueBuild & ",@CCTRI_TxnAuthorizationStamp"
									End If
									If CreditMemoLineRet.CCTRI_ClientTransID <> "" Then
										.Parameters.AddWithValue("@CCTRI_ClientTransID", CreditMemoLineRet.CCTRI_ClientTransID)
										sValueInsert = sValueInsert & ",CCTRI_ClientTransID"
										sValueBuild = sValueBuild & ",@CCTRI_ClientTransID"
									End If
									If CreditMemoLineRet.CustomField1 <> "" Then
										.Parameters.AddWithValue("@CustomField1", CreditMemoLineRet.CustomField1)
										sValueInsert = sValueInsert & ",CustomField1"
										sValueBuild = sValueBuild & ",@CustomField1"
									End If
									If CreditMemoLineRet.CustomField2 <> "" Then
										.Parameters.AddWithValue("@CustomField2", CreditMemoLineRet.CustomField2)
										sValueInsert = sValueInsert & ",CustomField2"
										sValueBuild = sValueBuild & ",@CustomField2"
									End If
									If CreditMemoLineRet.CustomField3 <> "" Then
										.Parameters.AddWithValue("@CustomField3", CreditMemoLineRet.CustomField3)
										sValueInsert = sValueInsert & ",CustomField3"
										sValueBuild = sValueBuild & ",@CustomField3"
									End If
									If CreditMemoLineRet.CustomField4 <> "" Then
										.Parameters.AddWithValue("@CustomField4", CreditMemoLineRet.CustomField4)
										sValueInsert = sValueInsert & ",CustomField4"
										sValueBuild = sValueBuild & ",@CustomField4"
									End If
									If CreditMemoLineRet.CustomField5 <> "" Then
										.Parameters.AddWithValue("@CustomField5", CreditMemoLineRet.CustomField5)
										sValueInsert = sValueInsert & ",CustomField5"
										sValueBuild = sValueBuild & ",@CustomField5"
									End If
									If CreditMemoLineRet.CustomField6 <> "" Then
										.Parameters.AddWithValue("@CustomField6", CreditMemoLineRet.CustomField6)
										sValueInsert = sValueInsert & ",CustomField6"
										sValueBuild = sValueBuild & ",@CustomField6"
									End If
									If CreditMemoLineRet.CustomField7 <> "" Then
										.Parameters.AddWithValue("@CustomField7", CreditMemoLineRet.CustomField7)
										sValueInsert = sValueInsert & ",CustomField7"
										sValueBuild = sValueBuild & ",@CustomField7"
									End If
									If CreditMemoLineRet.CustomField8 <> "" Then
										.Parameters.AddWithValue("@CustomField8", CreditMemoLineRet.CustomField8)
										sValueInsert = sValueInsert & ",CustomField8"
										sValueBuild = sValueBuild & ",@CustomField8"
									End If
									If CreditMemoLineRet.CustomField9 <> "" Then
										.Parameters.AddWithValue("@CustomField9", CreditMemoLineRet.CustomField9)
										sValueInsert = sValueInsert & ",CustomField9"
										sValueBuild = sValueBuild & ",@CustomField9"
									End If
									If CreditMemoLineRet.CustomField10 <> "" Then
										.Parameters.AddWithValue("@CustomField10", CreditMemoLineRet.CustomField10)
										sValueInsert = sValueInsert & ",CustomField10"
										sValueBuild = sValueBuild & ",@CustomField10"
									End If
									If CreditMemoLineRet.CustomField11 <> "" Then
										.Parameters.AddWithValue("@CustomField11", CreditMemoLineRet.CustomField11)
										sValueInsert = sValueInsert & ",CustomField11"
										sValueBuild = sValueBuild & ",@CustomField11"
									End If
									If CreditMemoLineRet.CustomField12 <> "" Then
										.Parameters.AddWithValue("@CustomField12", CreditMemoLineRet.CustomField12)
										sValueInsert = sValueInsert & ",CustomField12"
										sValueBuild = sValueBuild & ",@CustomField12"
									End If
									If CreditMemoLineRet.CustomField13 <> "" Then
										.Parameters.AddWithValue("@CustomField13", CreditMemoLineRet.CustomField13)
										sValueInsert = sValueInsert & ",CustomField13"
										sValueBuild = sValueBuild & ",@CustomField13"
									End If
									If CreditMemoLineRet.CustomField14 <> "" Then
										.Parameters.AddWithValue("@CustomField14", CreditMemoLineRet.CustomField14)
										sValueInsert = sValueInsert & ",CustomField14"
										sValueBuild = sValueBuild & ",@CustomField14"
									End If
									If CreditMemoLineRet.CustomField15 <> "" Then
										.Parameters.AddWithValue("@CustomField15", CreditMemoLineRet.CustomField15)
										sValueInsert = sValueInsert & ",CustomField15"
										sValueBuild = sValueBuild & ",@CustomField15"
									End If
									If CreditMemoLineRet.PARENT_IDKEY <> "" Then
										.Parameters.AddWithValue("@PARENT_IDKEY", CreditMemoLineRet.PARENT_IDKEY)
										sValueInsert = sValueInsert & ",PARENT_IDKEY"
										sValueBuild = sValueBuild & ",@PARENT_IDKEY"
									End If
									If CreditMemoLineRet.GroupPARENT_IDKEY <> "" Then
										' A nested line's GroupPARENT_IDKEY is taken from the line
										' as received. It is not set here from the enclosing
										' group's TxnLineID.
										.Parameters.AddWithValue("@GroupPARENT_IDKEY", CreditMemoLineRet.GroupPARENT_IDKEY)
										sValueInsert = sValueInsert & ",GroupPARENT_IDKEY"
										sValueBuild = sValueBuild & ",@GroupPARENT_IDKEY"
									End If
									If CStr(CreditMemoLineRet.SeqNum) <> "" Then
										.Parameters.AddWithValue("@SeqNum", Int32.Parse(CreditMemoLineRet.SeqNum))
										sValueInsert = sValueInsert & ",SeqNum"
										sValueBuild = sValueBuild & ",@SeqNum"
									End If
									' Same join as every other insert: names and placeholders come
									' from lists appended in step, with one leading comma trimmed
									' when the first column was absent.
									sSQLBuild = sSQLBuild & sValueInsert.TrimStart(","c) & " ) VALUES ( " & sValueBuild.TrimStart(","c) & " )"
									.Connection = oConnMySQL
									.CommandType = CommandType.Text
									.CommandText = sSQLBuild
								End With
								' Runs inside the transaction opened before the group delete,
								' along with the group row and the nested-line delete for this
								' group.
								commandMySQL.ExecuteNonQuery()
								commandMySQL.Dispose()
							Next
						Next
						' Reached only after every group and every nested line of this memo have
						' been written. All groups of one memo commit together, not one by one.
						ExecMySQLTxnText("COMMIT")
					Catch ex As Exception
						If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
						RollbackMySQLTxn()
						' One Try covers all groups of this memo and their nested lines, so a
						' failure in any of them skips every later group and nested line of this
						' memo. The deletes and the groups and lines already written are rolled back.
						glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & CreditMemo.TxnID & ". " & sSQLBuild & " " & ex.Message, gMyName, False)
						NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "", Nothing)
					End Try
				Else
					' Only the group table is named here, keyed by the memo's TxnID. Nested line
					' rows stored under group TxnLineIDs are not part of this call. Like the other
					' Else deletes, it runs outside the Try.
					DeleteChildRecordFromDB("creditmemolinegroupret", CreditMemo.TxnID)
				End If
			Next
		End If

	End Sub

#End Region
End Class
