Option Strict Off
Option Explicit On

Imports SDKDatabase.GlobalVariable
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Partial Public Class Checks


#Region "Populate Database"
	''' <summary>
	''' Writes each check in _checkList to the [check] table. It updates the row when one with the
	''' same TxnID exists and inserts a new row otherwise. Then, when gSupportSubTablesPopulate is
	''' set, it replaces each check's child rows in four passes. Every statement runs on oConnSQL,
	''' which must already be open. Each statement is sent on its own, except that a group line's
	''' nested item lines (their delete and inserts) run in one transaction, so a failure or
	''' cancellation leaves earlier writes in place.
	''' </summary>
	Private Sub SQLServerPopulate(ByVal _checkList As List(Of Check))
		' setValueSELECT holds only the text of the existence lookup, while setValue is reused for
		' every UPDATE and INSERT this method builds, including child rows. Each catch block logs
		' setValue, so the log shows the text of the statement that was being built when the
		' failure happened.
		Dim setValueSELECT As String = ""
		' setValue is never cleared between checks or child rows; each path overwrites it when it
		' starts building. A failure raised before that point, such as a failed existence lookup,
		' therefore logs the text left over from the previous statement.
		Dim setValue As String = ""
		' FieldName collects the column list and FieldValue the matching placeholder list for each
		' INSERT. They are always appended in pairs, so the n-th column lines up with the n-th
		' placeholder. A new field must be added to both lists at the same position.
		Dim FieldName As String = ""
		Dim FieldValue As String = ""
		' RecordExist is declared once for the whole loop and is reassigned only when the
		' existence lookup below runs.
		Dim RecordExist As Integer = 0

		' k is reset to 0 before each check's child list in every pass and counts up to that
		' list's Count. It is shared by all four passes.
		Dim k As Long

		' Each check has its own Try, so one bad check does not stop the rest of the list.
		For Each obj In _checkList
			' Everything from the progress event to the row counter sits inside this Try. A
			' conversion error, a failed lookup or a rejected statement therefore ends work on the
			' current check only.
			Try

				' The status text is raised again for every check, not once per run, so a listener
				' sees it repeated for each check in the list.
				RaiseEvent StatusEvent("Sending to database: Check")
				' gRecordSent counts every check reached, including one that later fails and the
				' one at which cancellation stops. It can therefore run ahead of gRowsAdded plus
				' gRowsUpdated.
				gRecordSent += 1
				' gtotalRecord is not changed here; the event pairs the running count with it. For
				' example, while the fourth of ten checks is being sent, the event carries 4 and
				' whatever total gtotalRecord holds.
				RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

				' Cancellation leaves the whole method. No child tables are written for any check
				' in this run, including checks already written above.
				If gCancel Then
					' CancelEvent is raised before leaving, and nothing in this method resets
					' gCancel, so the flag is still set when control returns to the caller.
					RaiseEvent CancelEvent()
					Exit Sub
				End If

				' The existence lookup runs only when user data fields are supported,
				' gAppendData is empty or a refresh is writing. Its count decides between the UPDATE
				' and INSERT paths below.
				If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
					' The lookup counts rows rather than fetching one, so a TxnID stored twice
					' gives 2 and still selects UPDATE. When the condition above is false,
					' RecordExist keeps the value from an earlier check. If the condition is false
					' for every check, the value stays 0 and every check is inserted.
					setValueSELECT = "SELECT COUNT(*) FROM [check] WHERE TxnID = @TxnID"
					' commandSQL is not declared in this method, and every statement here is built
					' on it in turn. Each new assignment replaces the reference to the previous
					' command, and the catch blocks dispose whichever command it refers to at the
					' moment of failure.
					commandSQL = New SqlCommand(setValueSELECT, oConnSQL)
					' If() turns a Nothing TxnID into an empty string, so the lookup always sends
					' a value.
					commandSQL.Parameters.AddWithValue("@TxnID", If(obj.TxnID, ""))
					' COUNT(*) comes back as an int object and is taken into RecordExist by
					' late-bound conversion under Option Strict Off.
					RecordExist = commandSQL.ExecuteScalar()
					' The lookup command is disposed as soon as the count is read, before a new
					' command is built for the UPDATE or INSERT. If ExecuteScalar throws, this
					' line is skipped and the catch disposes the command instead.
					commandSQL.Dispose()
				End If

				' Any positive count takes the UPDATE path. This includes a TxnID stored more than
				' once, and the statement then rewrites every row carrying that TxnID.
				If RecordExist > 0 Then
					'Update
					setValue = "UPDATE [check] Set "

					' Only non-empty fields go into the SET list. A source value that arrives
					' empty leaves the stored column as it was rather than clearing it.
					commandSQL = New SqlCommand
					' Each non-empty source field adds one named parameter and one SET item
					' together. The parameter collection and the statement text therefore always
					' name the same placeholders, and the INSERT path below follows the same
					' pattern.
					With commandSQL

						' The command was just created, so its parameter collection is already
						' empty before this call.
						.Parameters.Clear()

						' TimeCreated is the one SET item written without a leading comma. Every
						' later item starts with a comma; a comma left in front when TimeCreated is
						' missing is removed once the statement is built.
						If obj.TimeCreated <> "" Then
							' Text is converted to typed values here, before any SQL runs. A value
							' that does not parse throws, the catch logs it, and this check is
							' skipped with no partial write. Convert.ToDateTime reads the current
							' culture, so a string such as 03/04 is read as day-month or month-day
							' depending on the machine's settings.
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(obj.TimeCreated))
							setValue += "TimeCreated=@TimeCreated"
						End If

						' When TimeCreated is empty, this becomes the first SET item, and its
						' leading comma is the one removed after the statement is built. For
						' example, Set ,TimeModified=@TimeModified becomes Set
						' TimeModified=@TimeModified.
						If obj.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(obj.TimeModified))
							setValue += ",TimeModified=@TimeModified"
						End If

						If obj.EditSequence <> "" Then
							' Text fields are passed as .NET strings, which AddWithValue sends as
							' nvarchar parameters. The value reaches the server as parameter data
							' and never becomes part of the statement text.
							.Parameters.AddWithValue("@EditSequence", obj.EditSequence)
							setValue += ",EditSequence=@EditSequence"
						End If

						' TxnNumber is the only check field parsed as a whole number.
						' Integer.Parse with its default styles rejects text such as "12.0" or
						' "1,000", so either value makes this check fail and be skipped.
						If obj.TxnNumber <> "" Then
							' Integer.Parse needs whole-number text within the Int32 range. A
							' value above 2147483647 throws.
							.Parameters.AddWithValue("@TxnNumber", Integer.Parse(obj.TxnNumber))
							setValue += ",TxnNumber=@TxnNumber"
						End If

						' Reference fields come in ListID and FullName pairs, and each half is
						' tested on its own. An update that carries only a FullName overwrites
						' that column and leaves the stored ListID as it was.
						If obj.AccountRef_ListID <> "" Then
							.Parameters.AddWithValue("@AccountRef_ListID", obj.AccountRef_ListID)
							setValue += ",AccountRef_ListID=@AccountRef_ListID"
						End If

						If obj.AccountRef_FullName <> "" Then
							.Parameters.AddWithValue("@AccountRef_FullName", obj.AccountRef_FullName)
							setValue += ",AccountRef_FullName=@AccountRef_FullName"
						End If

						If obj.PayeeEntityRef_ListID <> "" Then
							.Parameters.AddWithValue("@PayeeEntityRef_ListID", obj.PayeeEntityRef_ListID)
							setValue += ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
						End If


						If obj.PayeeEntityRef_FullName <> "" Then
							.Parameters.AddWithValue("@PayeeEntityRef_FullName", obj.PayeeEntityRef_FullName)
							setValue += ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
						End If

						If obj.RefNumber <> "" Then
							.Parameters.AddWithValue("@RefNumber", obj.RefNumber)
							setValue += ",RefNumber=@RefNumber"
						End If

						If obj.TxnDate <> "" Then
							.Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(obj.TxnDate))
							setValue += ",TxnDate=@TxnDate"
						End If

						' Convert.ToDecimal parses with number styles that allow thousands
						' separators and a leading sign. Under the invariant culture, "1,234.50"
						' gives 1234.50 and "-5" gives -5, while "12,50" is read as 1250 because
						' the comma counts as a group separator.
						If obj.Amount <> "" Then
							' Convert.ToDecimal reads the invariant culture, so "12.50" parses as
							' 12.5 whatever the decimal mark of the machine.
							.Parameters.AddWithValue("@Amount", Convert.ToDecimal(obj.Amount, System.Globalization.CultureInfo.InvariantCulture))
							setValue += ",Amount=@Amount"
						End If

						If obj.CurrencyRef_ListID <> "" Then
							.Parameters.AddWithValue("@CurrencyRef_ListID", obj.CurrencyRef_ListID)
							setValue += ",CurrencyRef_ListID=@CurrencyRef_ListID"
						End If

						If obj.CurrencyRef_FullName <> "" Then
							.Parameters.AddWithValue("@CurrencyRef_FullName", obj.CurrencyRef_FullName)
							setValue += ",CurrencyRef_FullName=@CurrencyRef_FullName"
						End If

						' ExchangeRate and AmountInHomeCurrency follow the same rule as Amount. A
						' rate such as "0.7345" keeps all four decimal places in the parameter,
						' and the column's declared scale decides how many the server stores.
						If obj.ExchangeRate <> "" Then
							.Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(obj.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
							setValue += ",ExchangeRate=@ExchangeRate"
						End If

						If obj.AmountInHomeCurrency <> "" Then
							.Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(obj.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
							setValue += ",AmountInHomeCurrency=@AmountInHomeCurrency"
						End If

						' The parameter is named @FooMemo while the column is [Memo]. The name
						' only has to match the placeholder in the SET text, and the check INSERT
						' and the expense line INSERT use the same pairing.
						If obj.Memo <> "" Then
							.Parameters.AddWithValue("@FooMemo", obj.Memo)
							' The brackets keep the column name from being read as a keyword. The
							' parameter name must match the placeholder used in the SET text.
							setValue += ",[Memo]=@FooMemo"
						End If

						' Each address line follows the non-empty rule on its own. Clearing
						' Address_Addr2 in the source while Address_Addr1 stays set writes Addr1
						' and leaves the old Addr2 text in the row.
						If obj.Address_Addr1 <> "" Then
							.Parameters.AddWithValue("@Address_Addr1", obj.Address_Addr1)
							setValue += ",Address_Addr1=@Address_Addr1"
						End If

						If obj.Address_Addr2 <> "" Then
							.Parameters.AddWithValue("@Address_Addr2", obj.Address_Addr2)
							setValue += ",Address_Addr2=@Address_Addr2"
						End If

						If obj.Address_Addr3 <> "" Then
							.Parameters.AddWithValue("@Address_Addr3", obj.Address_Addr3)
							setValue += ",Address_Addr3=@Address_Addr3"
						End If

						If obj.Address_Addr4 <> "" Then
							.Parameters.AddWithValue("@Address_Addr4", obj.Address_Addr4)
							setValue += ",Address_Addr4=@Address_Addr4"
						End If

						If obj.Address_Addr5 <> "" Then
							.Parameters.AddWithValue("@Address_Addr5", obj.Address_Addr5)
							setValue += ",Address_Addr5=@Address_Addr5"
						End If

						If obj.Address_City <> "" Then
							.Parameters.AddWithValue("@Address_City", obj.Address_City)
							setValue += ",Address_City=@Address_City"
						End If

						If obj.Address_State <> "" Then
							.Parameters.AddWithValue("@Address_State", obj.Address_State)
							setValue += ",Address_State=@Address_State"
						End If

						If obj.Address_PostalCode <> "" Then
							.Parameters.AddWithValue("@Address_PostalCode", obj.Address_PostalCode)
							setValue += ",Address_PostalCode=@Address_PostalCode"
						End If

						If obj.Address_Country <> "" Then
							.Parameters.AddWithValue("@Address_Country", obj.Address_Country)
							setValue += ",Address_Country=@Address_Country"
						End If

						If obj.Address_Note <> "" Then
							.Parameters.AddWithValue("@Address_Note", obj.Address_Note)
							setValue += ",Address_Note=@Address_Note"
						End If

						' The parsed value is a .NET Boolean, which AddWithValue sends as bit:
						' "true" in any letter case stores 1 and "false" stores 0.
						If obj.IsToBePrinted <> "" Then
							' Convert.ToBoolean accepts only "True" or "False", in any letter
							' case. Text such as "1" or "yes" throws, and this check is skipped.
							.Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(obj.IsToBePrinted))
							setValue += ",IsToBePrinted=@IsToBePrinted"
						End If

						If obj.IsTaxIncluded <> "" Then
							.Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(obj.IsTaxIncluded))
							setValue += ",IsTaxIncluded=@IsTaxIncluded"
						End If

						If obj.SalesTaxCodeRef_ListID <> "" Then
							.Parameters.AddWithValue("@SalesTaxCodeRef_ListID", obj.SalesTaxCodeRef_ListID)
							setValue += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
						End If

						If obj.SalesTaxCodeRef_FullName <> "" Then
							.Parameters.AddWithValue("@SalesTaxCodeRef_FullName", obj.SalesTaxCodeRef_FullName)
							setValue += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
						End If

						' ExternalGUID is not converted to a Guid here. It is sent as text,
						' exactly as it arrived.
						If obj.ExternalGUID <> "" Then
							.Parameters.AddWithValue("@ExternalGUID", obj.ExternalGUID)
							setValue += ",ExternalGUID=@ExternalGUID"
						End If

						' Every UPDATE writes an empty string to LSData. The INSERT path never
						' writes it.
						.Parameters.AddWithValue("@LSData", "")
						' Because this item is always added, the SET list is never empty. A check
						' with only TxnID set builds UPDATE [check] Set ,LSData=@LSData WHERE
						' TxnID=@TxnID, which becomes UPDATE [check] Set LSData=@LSData WHERE
						' TxnID=@TxnID once the comma is removed.
						setValue += ",LSData=@LSData"

						' UserData is written only when non-empty, unlike LSData, so a stored
						' UserData value survives an update whose source has none.
						If obj.UserData <> "" Then
							.Parameters.AddWithValue("@UserData", obj.UserData)
							setValue += ",UserData=@UserData"
						End If

						' The row is matched on TxnID, the same key the existence count used.
						.Parameters.AddWithValue("@TxnID", If(obj.TxnID, ""))
						setValue += " WHERE TxnID=@TxnID"
						' Replace looks for the exact text "UPDATE [check] Set ,", which appears
						' only when TimeCreated was skipped. When TimeCreated is present, the text
						' continues "Set TimeCreated=" and the call changes nothing.
						setValue = setValue.Replace("UPDATE [check] Set ,", "UPDATE [check] Set ")

						' The command only borrows oConnSQL. Nothing in this method opens or
						' closes the connection, so it must be open before ExecuteNonQuery runs
						' below.
						.Connection = oConnSQL
						.CommandType = CommandType.Text
						' Example: if only TimeCreated, Amount and TxnID are set, the text is
						' UPDATE [check] Set
						' TimeCreated=@TimeCreated,Amount=@Amount,LSData=@LSData WHERE
						' TxnID=@TxnID.
						.CommandText = setValue

					End With

					' The rows-affected count returned here is not read. gRowsUpdated rises by one
					' however many rows the WHERE clause matched, whether zero, one, or two for a
					' duplicated TxnID.
					commandSQL.ExecuteNonQuery()
					commandSQL.Dispose()

					' This count is reached only after ExecuteNonQuery returns. A failed update
					' throws past this line.
					gRowsUpdated += 1

				Else
					'Insert
					FieldName = ""
					' FieldName and FieldValue are shared with every other insert in this method,
					' so they are emptied for each check before any column is appended.
					FieldValue = ""
					setValue = "INSERT INTO [check] ( "

					' Empty fields are left out of both lists. Those columns then get whatever the
					' table supplies for an omitted column, its default or NULL.
					commandSQL = New SqlCommand

					With commandSQL

						.Parameters.Clear()

						' TxnID opens both the column list and the value list without a comma.
						' Every later field is appended with a leading comma.
						If obj.TxnID <> "" Then
							' In Visual Basic a Nothing string compares equal to "", so a TxnID of
							' Nothing is skipped here just like an empty one. A non-empty TxnID is
							' needed for the INSERT text to be well formed, because every later
							' field brings a leading comma.
							.Parameters.AddWithValue("@TxnID", obj.TxnID)
							FieldName += "TxnID"
							FieldValue += "@TxnID"
						End If

						If obj.TimeCreated <> "" Then
							' The INSERT converts each field exactly as the UPDATE path does. A
							' value that would fail there fails here too, and the check then gets
							' no row at all.
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(obj.TimeCreated))
							FieldName += ",TimeCreated"
							FieldValue += ",@TimeCreated"
						End If

						If obj.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(obj.TimeModified))
							FieldName += ",TimeModified"
							FieldValue += ",@TimeModified"
						End If

						If obj.EditSequence <> "" Then
							.Parameters.AddWithValue("@EditSequence", obj.EditSequence)
							FieldName += ",EditSequence"
							FieldValue += ",@EditSequence"
						End If

						If obj.TxnNumber <> "" Then
							.Parameters.AddWithValue("@TxnNumber", Integer.Parse(obj.TxnNumber))
							FieldName += ",TxnNumber"
							FieldValue += ",@TxnNumber"
						End If

						If obj.AccountRef_ListID <> "" Then
							.Parameters.AddWithValue("@AccountRef_ListID", obj.AccountRef_ListID)
							FieldName += ",AccountRef_ListID"
							FieldValue += ",@AccountRef_ListID"
						End If

						If obj.AccountRef_FullName <> "" Then
							.Parameters.AddWithValue("@AccountRef_FullName", obj.AccountRef_FullName)
							FieldName += ",AccountRef_FullName"
							FieldValue += ",@AccountRef_FullName"
						End If

						If obj.PayeeEntityRef_ListID <> "" Then
							.Parameters.AddWithValue("@PayeeEntityRef_ListID", obj.PayeeEntityRef_ListID)
							FieldName += ",PayeeEntityRef_ListID"
							FieldValue += ",@PayeeEntityRef_ListID"
						End If


						If obj.PayeeEntityRef_FullName <> "" Then
							.Parameters.AddWithValue("@PayeeEntityRef_FullName", obj.PayeeEntityRef_FullName)
							FieldName += ",PayeeEntityRef_FullName"
							FieldValue += ",@PayeeEntityRef_FullName"
						End If

						If obj.RefNumber <> "" Then
							.Parameters.AddWithValue("@RefNumber", obj.RefNumber)
							FieldName += ",RefNumber"
							FieldValue += ",@RefNumber"
						End If

						If obj.TxnDate <> "" Then
							' TxnDate goes through the same culture-dependent Convert.ToDateTime
							' as the timestamps. A date-only string becomes a DateTime at
							' midnight.
							.Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(obj.TxnDate))
							FieldName += ",TxnDate"
							FieldValue += ",@TxnDate"
						End If

						If obj.Amount <> "" Then
							.Parameters.AddWithValue("@Amount", Convert.ToDecimal(obj.Amount, System.Globalization.CultureInfo.InvariantCulture))
							FieldName += ",Amount"
							FieldValue += ",@Amount"
						End If

						If obj.CurrencyRef_ListID <> "" Then
							.Parameters.AddWithValue("@CurrencyRef_ListID", obj.CurrencyRef_ListID)
							FieldName += ",CurrencyRef_ListID"
							FieldValue += ",@CurrencyRef_ListID"
						End If

						If obj.CurrencyRef_FullName <> "" Then
							.Parameters.AddWithValue("@CurrencyRef_FullName", obj.CurrencyRef_FullName)
							FieldName += ",CurrencyRef_FullName"
							FieldValue += ",@CurrencyRef_FullName"
						End If

						If obj.ExchangeRate <> "" Then
							.Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(obj.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
							FieldName += ",ExchangeRate"
							FieldValue += ",@ExchangeRate"
						End If

						If obj.AmountInHomeCurrency <> "" Then
							.Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(obj.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
							FieldName += ",AmountInHomeCurrency"
							FieldValue += ",@AmountInHomeCurrency"
						End If

						' The bracketed [Memo] in the column list and @FooMemo in the value list
						' are appended at the same position, so the parameter lines up with its
						' column.
						If obj.Memo <> "" Then
							.Parameters.AddWithValue("@FooMemo", obj.Memo)
							FieldName += ",[Memo]"
							FieldValue += ",@FooMemo"
						End If

						If obj.Address_Addr1 <> "" Then
							.Parameters.AddWithValue("@Address_Addr1", obj.Address_Addr1)
							FieldName += ",Address_Addr1"
							FieldValue += ",@Address_Addr1"
						End If

						If obj.Address_Addr2 <> "" Then
							.Parameters.AddWithValue("@Address_Addr2", obj.Address_Addr2)
							FieldName += ",Address_Addr2"
							FieldValue += ",@Address_Addr2"
						End If

						If obj.Address_Addr3 <> "" Then
							.Parameters.AddWithValue("@Address_Addr3", obj.Address_Addr3)
							FieldName += ",Address_Addr3"
							FieldValue += ",@Address_Addr3"
						End If

						If obj.Address_Addr4 <> "" Then
							.Parameters.AddWithValue("@Address_Addr4", obj.Address_Addr4)
							FieldName += ",Address_Addr4"
							FieldValue += ",@Address_Addr4"
						End If

						If obj.Address_Addr5 <> "" Then
							.Parameters.AddWithValue("@Address_Addr5", obj.Address_Addr5)
							FieldName += ",Address_Addr5"
							FieldValue += ",@Address_Addr5"
						End If

						If obj.Address_City <> "" Then
							.Parameters.AddWithValue("@Address_City", obj.Address_City)
							FieldName += ",Address_City"
							FieldValue += ",@Address_City"
						End If

						If obj.Address_State <> "" Then
							.Parameters.AddWithValue("@Address_State", obj.Address_State)
							FieldName += ",Address_State"
							FieldValue += ",@Address_State"
						End If

						If obj.Address_PostalCode <> "" Then
							.Parameters.AddWithValue("@Address_PostalCode", obj.Address_PostalCode)
							FieldName += ",Address_PostalCode"
							FieldValue += ",@Address_PostalCode"
						End If

						If obj.Address_Country <> "" Then
							.Parameters.AddWithValue("@Address_Country", obj.Address_Country)
							FieldName += ",Address_Country"
							FieldValue += ",@Address_Country"
						End If

						If obj.Address_Note <> "" Then
							.Parameters.AddWithValue("@Address_Note", obj.Address_Note)
							FieldName += ",Address_Note"
							FieldValue += ",@Address_Note"
						End If

						If obj.IsToBePrinted <> "" Then
							.Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(obj.IsToBePrinted))
							FieldName += ",IsToBePrinted"
							FieldValue += ",@IsToBePrinted"
						End If

						If obj.IsTaxIncluded <> "" Then
							.Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(obj.IsTaxIncluded))
							FieldName += ",IsTaxIncluded"
							FieldValue += ",@IsTaxIncluded"
						End If

						If obj.SalesTaxCodeRef_ListID <> "" Then
							.Parameters.AddWithValue("@SalesTaxCodeRef_ListID", obj.SalesTaxCodeRef_ListID)
							FieldName += ",SalesTaxCodeRef_ListID"
							FieldValue += ",@SalesTaxCodeRef_ListID"
						End If

						If obj.SalesTaxCodeRef_FullName <> "" Then
							.Parameters.AddWithValue("@SalesTaxCodeRef_FullName", obj.SalesTaxCodeRef_FullName)
							FieldName += ",SalesTaxCodeRef_FullName"
							FieldValue += ",@SalesTaxCodeRef_FullName"
						End If

						If obj.ExternalGUID <> "" Then
							.Parameters.AddWithValue("@ExternalGUID", obj.ExternalGUID)
							FieldName += ",ExternalGUID"
							FieldValue += ",@ExternalGUID"
						End If

						If obj.UserData <> "" Then
							.Parameters.AddWithValue("@UserData", obj.UserData)
							FieldName += ",UserData"
							FieldValue += ",@UserData"
						End If

						' Example: if only TxnID and Amount are set, this gives INSERT INTO
						' [check] ( TxnID,Amount ) VALUES ( @TxnID,@Amount ).
						setValue = setValue & FieldName & " ) VALUES ( " & FieldValue & " )"

						' All statements in this method share oConnSQL and run one after another,
						' in list order, on that single connection.
						.Connection = oConnSQL
						.CommandType = CommandType.Text
						.CommandText = setValue

					End With

					' If ExecuteNonQuery throws, for example because the server rejects a value
					' that does not fit its column, control jumps to the catch, which disposes the
					' command there.
					commandSQL.ExecuteNonQuery()
					commandSQL.Dispose()

					' This count is reached only after the insert runs without error.
					gRowsAdded += 1

				End If
			Catch ex As Exception
				' commandSQL may refer to the lookup command, the statement command, or a command
				' left from an earlier check when the failure came before either was built. The
				' catch disposes whichever one it holds.
				If commandSQL IsNot Nothing Then commandSQL.Dispose()
				' After logging, the loop continues with the next check. For failures while
				' building or running the UPDATE or INSERT, setValue holds that statement's text
				' as far as it was built.
				glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & obj.TxnID & ". " & setValue & " " & ex.Message, gMyName, False)
				' The failure is recorded against TableNameQB with the check's TxnID. gRowsAdded
				' and gRowsUpdated do not change for this check.
				NewError(TableNameQB, "Populating Sql server db", ex.Message, obj.TxnID)
			End Try
		Next

		' Child tables are written only after every check has been handled, in four separate
		' passes over the list: linked transactions, expense lines, item lines, then item group
		' lines with their nested item lines. A check whose own row failed above still has its
		' children written here.
		If gSupportSubTablesPopulate Then
			' This first pass writes only linkedtxnret. Each pass walks the whole check list
			' again, so with three checks the work order is all three checks' linked transactions,
			' then all three checks' expense lines, then their item lines, then their groups.
			For Each obj In _checkList
				' A check with an empty list only gets the delete in the Else branch, so any rows
				' already stored for it in this table are removed.
				If obj.linkedTxnList.Count > 0 Then
					' Cancellation is checked between checks, before the delete. It never stops a
					' check between clearing its rows and reinserting them.
					If gCancel Then
						' Leaving here skips the remaining checks in this pass and all later
						' passes. Checks earlier in this pass already had their linked
						' transactions replaced.
						RaiseEvent CancelEvent()
						Exit Sub
					End If
					' Existing rows are cleared before the list is inserted in full. A failed
					' insert is logged and skipped, so the table can end up holding fewer rows
					' than the list.
					DeleteChildRecordFromDB("linkedtxnret", obj.TxnID)
					' Raised once for each check that has linked transactions. A check with an
					' empty list raises no status text and only gets the delete.
					RaiseEvent StatusEvent("Sending to database: LinkedTxn")
					' k restarts for each check, so RecordEvent reports progress within this
					' check's list, for example 3 of 5, not progress across the run.
					k = 0
					' Each linked transaction has its own Try, so one rejected row does not stop
					' the rest of this check's list.
					For Each objSub In obj.linkedTxnList
						Try
							' k is raised before the row is written, so a row that then fails
							' still advances the progress shown.
							k += 1
							RaiseEvent RecordEvent(k, obj.linkedTxnList.Count)
							' The statement is rebuilt from scratch for each child row, with
							' FieldName and FieldValue emptied first, so no column from the
							' check's own insert or from an earlier row leaks in.
							FieldName = ""
							FieldValue = ""
							setValue = "INSERT INTO linkedtxnret ( "

							' Each row gets a fresh command; the previous row's command was
							' disposed on both the success and the failure path.
							commandSQL = New SqlCommand

							With commandSQL

								.Parameters.Clear()

								' TxnID opens both lists without a comma, as in the check insert.
								If objSub.TxnID <> "" Then
									' As with the check, an empty TxnID here would make the column
									' list start with a comma. Each linked transaction therefore
									' needs a TxnID for its insert text to be well formed.
									.Parameters.AddWithValue("@TxnID", objSub.TxnID)
									FieldName += "TxnID"
									FieldValue += "@TxnID"
								End If

								If objSub.TxnType <> "" Then
									.Parameters.AddWithValue("@TxnType", objSub.TxnType)
									FieldName += ",TxnType"
									FieldValue += ",@TxnType"
								End If

								If objSub.TxnDate <> "" Then
									' Linked transaction dates use the same culture-dependent
									' Convert.ToDateTime as the check's own dates, so their
									' reading depends on the machine's settings.
									.Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(objSub.TxnDate))
									FieldName += ",TxnDate"
									FieldValue += ",@TxnDate"
								End If

								If objSub.RefNumber <> "" Then
									.Parameters.AddWithValue("@RefNumber", objSub.RefNumber)
									FieldName += ",RefNumber"
									FieldValue += ",@RefNumber"
								End If

								If objSub.LinkType <> "" Then
									.Parameters.AddWithValue("@LinkType", objSub.LinkType)
									FieldName += ",LinkType"
									FieldValue += ",@LinkType"
								End If

								If objSub.Amount <> "" Then
									' Linked amounts use the invariant culture, and a leading
									' minus is allowed, so "-25.00" parses as -25.
									.Parameters.AddWithValue("@Amount", Convert.ToDecimal(objSub.Amount, System.Globalization.CultureInfo.InvariantCulture))
									FieldName += ",Amount"
									FieldValue += ",@Amount"
								End If

								' PARENT_IDKEY comes from the child object itself; nothing here
								' sets it from the check's TxnID.
								If objSub.PARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@PARENT_IDKEY", objSub.PARENT_IDKEY)
									FieldName += ",PARENT_IDKEY"
									FieldValue += ",@PARENT_IDKEY"
								End If

								' CStr lets this test work whatever type SeqNum has. Integer.Parse
								' then needs whole-number text within the Int32 range, or this row
								' is logged and skipped.
								If CStr(objSub.SeqNum) <> "" Then
									' Example: SeqNum "3" is sent as the integer 3. " 3 " also
									' parses, because surrounding white space is allowed, while
									' "3.0" throws and this row is skipped.
									.Parameters.AddWithValue("@SeqNum", Integer.Parse(objSub.SeqNum))
									FieldName += ",SeqNum"
									FieldValue += ",@SeqNum"
								End If

								' Example: a linked transaction with TxnID, TxnType and Amount set
								' gives INSERT INTO linkedtxnret ( TxnID,TxnType,Amount ) VALUES (
								' @TxnID,@TxnType,@Amount ).
								setValue = setValue & FieldName & " ) VALUES ( " & FieldValue & " )"

								.Connection = oConnSQL
								.CommandType = CommandType.Text
								.CommandText = setValue

							End With

							' Child inserts change no counter. Only check rows raise gRowsAdded or
							' gRowsUpdated.
							commandSQL.ExecuteNonQuery()
							commandSQL.Dispose()

						Catch ex As Exception
							' Only this row is abandoned. The loop continues with the next linked
							' transaction, and rows already inserted for this check stay.
							If commandSQL IsNot Nothing Then commandSQL.Dispose()
							' The failure is logged under LinkedTxn with the linked transaction's
							' own TxnID, not the check's TxnID.
							glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & objSub.TxnID & ". " & setValue & " " & ex.Message, gMyName, False)
							NewError("LinkedTxn", "Populating Sql server db", ex.Message, objSub.TxnID)
						End Try
					Next
				Else
					' A check with an empty list still has its stored linked transactions removed,
					' so links dropped in the source are also dropped from the table. This path
					' does not check the cancel flag.
					DeleteChildRecordFromDB("linkedtxnret", obj.TxnID)
				End If
			Next
			' The expense line pass repeats the linked transaction pattern: cancel check, delete
			' by the check's TxnID, then one insert per line, each with its own error handling.
			For Each obj In _checkList
				If obj.expenseLineRetList.Count > 0 Then
					' Because the passes run one after another, a cancel seen here leaves every
					' check's linked transactions rewritten while some checks' expense, item and
					' group lines are untouched.
					If gCancel Then
						RaiseEvent CancelEvent()
						Exit Sub
					End If
					DeleteChildRecordFromDB("expenselineret", obj.TxnID)
					' Raised once per check that has expense lines, naming the table being
					' written.
					RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
					k = 0
					For Each objSub In obj.expenseLineRetList
						Try
							k += 1
							RaiseEvent RecordEvent(k, obj.expenseLineRetList.Count)
							FieldName = ""
							FieldValue = ""
							setValue = "INSERT INTO expenselineret ( "

							commandSQL = New SqlCommand

							With commandSQL

								.Parameters.Clear()

								' For expense lines, TxnLineID opens both lists in the place TxnID
								' held for linked transactions. Each expense line needs a
								' non-empty TxnLineID for its insert text to be well formed.
								If objSub.TxnLineID <> "" Then
									.Parameters.AddWithValue("@TxnLineID", objSub.TxnLineID)
									FieldName += "TxnLineID"
									FieldValue += "@TxnLineID"
								End If

								If objSub.AccountRef_ListID <> "" Then
									.Parameters.AddWithValue("@AccountRef_ListID", objSub.AccountRef_ListID)
									FieldName += ",AccountRef_ListID"
									FieldValue += ",@AccountRef_ListID"
								End If

								If objSub.AccountRef_FullName <> "" Then
									.Parameters.AddWithValue("@AccountRef_FullName", objSub.AccountRef_FullName)
									FieldName += ",AccountRef_FullName"
									FieldValue += ",@AccountRef_FullName"
								End If

								If objSub.Amount <> "" Then
									' Expense amounts follow the same invariant-culture rule as
									' the check's Amount.
									.Parameters.AddWithValue("@Amount", Convert.ToDecimal(objSub.Amount, System.Globalization.CultureInfo.InvariantCulture))
									FieldName += ",Amount"
									FieldValue += ",@Amount"
								End If

								If objSub.Memo <> "" Then
									' This uses the same @FooMemo and [Memo] pairing as the check
									' insert, and the bracketed column name is kept in this table
									' too.
									.Parameters.AddWithValue("@FooMemo", objSub.Memo)
									FieldName += ",[Memo]"
									FieldValue += ",@FooMemo"
								End If

								' Customer, class, sales tax code and sales rep references are
								' written as separate ListID and FullName columns, each only when
								' non-empty, so a stored line may carry one half of a pair.
								If objSub.CustomerRef_ListID <> "" Then
									.Parameters.AddWithValue("@CustomerRef_ListID", objSub.CustomerRef_ListID)
									FieldName += ",CustomerRef_ListID"
									FieldValue += ",@CustomerRef_ListID"
								End If

								If objSub.CustomerRef_FullName <> "" Then
									.Parameters.AddWithValue("@CustomerRef_FullName", objSub.CustomerRef_FullName)
									FieldName += ",CustomerRef_FullName"
									FieldValue += ",@CustomerRef_FullName"
								End If

								If objSub.ClassRef_ListID <> "" Then
									.Parameters.AddWithValue("@ClassRef_ListID", objSub.ClassRef_ListID)
									FieldName += ",ClassRef_ListID"
									FieldValue += ",@ClassRef_ListID"
								End If

								If objSub.ClassRef_FullName <> "" Then
									.Parameters.AddWithValue("@ClassRef_FullName", objSub.ClassRef_FullName)
									FieldName += ",ClassRef_FullName"
									FieldValue += ",@ClassRef_FullName"
								End If

								If objSub.SalesTaxCodeRef_ListID <> "" Then
									.Parameters.AddWithValue("@SalesTaxCodeRef_ListID", objSub.SalesTaxCodeRef_ListID)
									FieldName += ",SalesTaxCodeRef_ListID"
									FieldValue += ",@SalesTaxCodeRef_ListID"
								End If

								If objSub.SalesTaxCodeRef_FullName <> "" Then
									.Parameters.AddWithValue("@SalesTaxCodeRef_FullName", objSub.SalesTaxCodeRef_FullName)
									FieldName += ",SalesTaxCodeRef_FullName"
									FieldValue += ",@SalesTaxCodeRef_FullName"
								End If

								' BillableStatus is stored as the source text; no value is checked
								' here.
								If objSub.BillableStatus <> "" Then
									.Parameters.AddWithValue("@BillableStatus", objSub.BillableStatus)
									FieldName += ",BillableStatus"
									FieldValue += ",@BillableStatus"
								End If

								If objSub.SalesRepRef_ListID <> "" Then
									.Parameters.AddWithValue("@SalesRepRef_ListID", objSub.SalesRepRef_ListID)
									FieldName += ",SalesRepRef_ListID"
									FieldValue += ",@SalesRepRef_ListID"
								End If

								If objSub.SalesRepRef_FullName <> "" Then
									.Parameters.AddWithValue("@SalesRepRef_FullName", objSub.SalesRepRef_FullName)
									FieldName += ",SalesRepRef_FullName"
									FieldValue += ",@SalesRepRef_FullName"
								End If

								' The fifteen custom fields are plain text values written in
								' numeric order. An empty one is left out, so that column gets the
								' table's own value in the new row.
								If objSub.CustomField1 <> "" Then
									.Parameters.AddWithValue("@CustomField1", objSub.CustomField1)
									FieldName += ",CustomField1"
									FieldValue += ",@CustomField1"
								End If

								If objSub.CustomField2 <> "" Then
									.Parameters.AddWithValue("@CustomField2", objSub.CustomField2)
									FieldName += ",CustomField2"
									FieldValue += ",@CustomField2"
								End If

								If objSub.CustomField3 <> "" Then
									.Parameters.AddWithValue("@CustomField3", objSub.CustomField3)
									FieldName += ",CustomField3"
									FieldValue += ",@CustomField3"
								End If

								If objSub.CustomField4 <> "" Then
									.Parameters.AddWithValue("@CustomField4", objSub.CustomField4)
									FieldName += ",CustomField4"
									FieldValue += ",@CustomField4"
								End If

								If objSub.CustomField5 <> "" Then
									.Parameters.AddWithValue("@CustomField5", objSub.CustomField5)
									FieldName += ",CustomField5"
									FieldValue += ",@CustomField5"
								End If

								If objSub.CustomField6 <> "" Then
									.Parameters.AddWithValue("@CustomField6", objSub.CustomField6)
									FieldName += ",CustomField6"
									FieldValue += ",@CustomField6"
								End If

								If objSub.CustomField7 <> "" Then
									.Parameters.AddWithValue("@CustomField7", objSub.CustomField7)
									FieldName += ",CustomField7"
									FieldValue += ",@CustomField7"
								End If

								If objSub.CustomField8 <> "" Then
									.Parameters.AddWithValue("@CustomField8", objSub.CustomField8)
									FieldName += ",CustomField8"
									FieldValue += ",@CustomField8"
								End If

								If objSub.CustomField9 <> "" Then
									.Parameters.AddWithValue("@CustomField9", objSub.CustomField9)
									FieldName += ",CustomField9"
									FieldValue += ",@CustomField9"
								End If

								If objSub.CustomField10 <> "" Then
									.Parameters.AddWithValue("@CustomField10", objSub.CustomField10)
									FieldName += ",CustomField10"
									FieldValue += ",@CustomField10"
								End If

								If objSub.CustomField11 <> "" Then
									.Parameters.AddWithValue("@CustomField11", objSub.CustomField11)
									FieldName += ",CustomField11"
									FieldValue += ",@CustomField11"
								End If

								If objSub.CustomField12 <> "" Then
									.Parameters.AddWithValue("@CustomField12", objSub.CustomField12)
									FieldName += ",CustomField12"
									FieldValue += ",@CustomField12"
								End If

								If objSub.CustomField13 <> "" Then
									.Parameters.AddWithValue("@CustomField13", objSub.CustomField13)
									FieldName += ",CustomField13"
									FieldValue += ",@CustomField13"
								End If

								If objSub.CustomField14 <> "" Then
									.Parameters.AddWithValue("@CustomField14", objSub.CustomField14)
									FieldName += ",CustomField14"
									FieldValue += ",@CustomField14"
								End If

								If objSub.CustomField15 <> "" Then
									.Parameters.AddWithValue("@CustomField15", objSub.CustomField15)
									FieldName += ",CustomField15"
									FieldValue += ",@CustomField15"
								End If

								If objSub.PARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@PARENT_IDKEY", objSub.PARENT_IDKEY)
									FieldName += ",PARENT_IDKEY"
									FieldValue += ",@PARENT_IDKEY"
								End If

								If CStr(objSub.SeqNum) <> "" Then
									.Parameters.AddWithValue("@SeqNum", Integer.Parse(objSub.SeqNum))
									FieldName += ",SeqNum"
									FieldValue += ",@SeqNum"
								End If

								' Example: an expense line with TxnLineID, AccountRef_ListID and
								' Amount gives INSERT INTO expenselineret (
								' TxnLineID,AccountRef_ListID,Amount ) VALUES (
								' @TxnLineID,@AccountRef_ListID,@Amount ).
								setValue = setValue & FieldName & " ) VALUES ( " & FieldValue & " )"

								.Connection = oConnSQL
								.CommandType = CommandType.Text
								.CommandText = setValue

							End With

							commandSQL.ExecuteNonQuery()
							commandSQL.Dispose()

						Catch ex As Exception
							If commandSQL IsNot Nothing Then commandSQL.Dispose()
							' The failure is logged under ExpenseLineRet with the expense line's
							' TxnLineID.
							glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & objSub.TxnLineID & ". " & setValue & " " & ex.Message, gMyName, False)
							NewError("ExpenseLineRet", "Populating Sql server db", ex.Message, objSub.TxnLineID)
						End Try
					Next
				Else
					' A check without expense lines still has its stored expense lines removed
					' under its TxnID.
					DeleteChildRecordFromDB("expenselineret", obj.TxnID)
				End If
			Next
			' Item lines follow the expense line pattern with more columns, including inventory
			' site and location, serial and lot numbers, cost, and links to other transactions.
			For Each obj In _checkList
				If obj.itemLineRetList.Count > 0 Then
					' A cancel seen here leaves linked transactions and expense lines rewritten
					' for every check, while item and group lines are written only for checks
					' earlier in this pass.
					If gCancel Then
						RaiseEvent CancelEvent()
						Exit Sub
					End If
					' Top-level item lines are cleared and rewritten by the check's TxnID. Nested
					' lines of item groups are handled in the later pass, keyed by the group
					' line's TxnLineID.
					DeleteChildRecordFromDB("itemlineret", obj.TxnID)
					' Raised once per check that has top-level item lines; nested lines of groups
					' raise no status text of their own.
					RaiseEvent StatusEvent("Sending to database: ItemLineRet")
					k = 0
					For Each objSub In obj.itemLineRetList
						Try
							k += 1
							RaiseEvent RecordEvent(k, obj.itemLineRetList.Count)
							FieldName = ""
							FieldValue = ""
							' A top-level item line and a nested item line of a group both go to
							' itemlineret, with identical column handling.
							setValue = "INSERT INTO itemlineret ( "

							commandSQL = New SqlCommand

							With commandSQL

								.Parameters.Clear()

								' TxnLineID opens both lists here too, so each item line needs a
								' non-empty TxnLineID for its insert text to be well formed.
								If objSub.TxnLineID <> "" Then
									.Parameters.AddWithValue("@TxnLineID", objSub.TxnLineID)
									FieldName += "TxnLineID"
									FieldValue += "@TxnLineID"
								End If

								If objSub.ItemRef_ListID <> "" Then
									.Parameters.AddWithValue("@ItemRef_ListID", objSub.ItemRef_ListID)
									FieldName += ",ItemRef_ListID"
									FieldValue += ",@ItemRef_ListID"
								End If

								If objSub.ItemRef_FullName <> "" Then
									.Parameters.AddWithValue("@ItemRef_FullName", objSub.ItemRef_FullName)
									FieldName += ",ItemRef_FullName"
									FieldValue += ",@ItemRef_FullName"
								End If

								If objSub.SalesRepRef_ListID <> "" Then
									.Parameters.AddWithValue("@SalesRepRef_ListID", objSub.SalesRepRef_ListID)
									FieldName += ",SalesRepRef_ListID"
									FieldValue += ",@SalesRepRef_ListID"
								End If

								If objSub.SalesRepRef_FullName <> "" Then
									.Parameters.AddWithValue("@SalesRepRef_FullName", objSub.SalesRepRef_FullName)
									FieldName += ",SalesRepRef_FullName"
									FieldValue += ",@SalesRepRef_FullName"
								End If

								If objSub.InvSiteRef_ListID <> "" Then
									.Parameters.AddWithValue("@InvSiteRef_ListID", objSub.InvSiteRef_ListID)
									FieldName += ",InvSiteRef_ListID"
									FieldValue += ",@InvSiteRef_ListID"
								End If

								If objSub.InvSiteRef_FullName <> "" Then
									.Parameters.AddWithValue("@InvSiteRef_FullName", objSub.InvSiteRef_FullName)
									FieldName += ",InvSiteRef_FullName"
									FieldValue += ",@InvSiteRef_FullName"
								End If

								If objSub.InvSiteLocRef_ListID <> "" Then
									.Parameters.AddWithValue("@InvSiteLocRef_ListID", objSub.InvSiteLocRef_ListID)
									FieldName += ",InvSiteLocRef_ListID"
									FieldValue += ",@InvSiteLocRef_ListID"
								End If

								If objSub.InvSiteLocRef_FullName <> "" Then
									.Parameters.AddWithValue("@InvSiteLocRef_FullName", objSub.InvSiteLocRef_FullName)
									FieldName += ",InvSiteLocRef_FullName"
									FieldValue += ",@InvSiteLocRef_FullName"
								End If
								If objSub.SerialNumber <> "" Then
									.Parameters.AddWithValue("@SerialNumber", objSub.SerialNumber)
									FieldName += ",SerialNumber"
									FieldValue += ",@SerialNumber"
								End If

								If objSub.LotNumber <> "" Then
									.Parameters.AddWithValue("@LotNumber", objSub.LotNumber)
									FieldName += ",LotNumber"
									FieldValue += ",@LotNumber"
								End If

								If objSub.Desc <> "" Then
									' @FooDesc is the placeholder for [Desc], appended at the same
									' position in both lists.
									.Parameters.AddWithValue("@FooDesc", objSub.Desc)
									' DESC is a T-SQL keyword, so the column name must stay
									' bracketed here and in every other [Desc] insert.
									FieldName += ",[Desc]"
									FieldValue += ",@FooDesc"
								End If

								If objSub.Quantity <> "" Then
									' Quantity is parsed as a decimal, not a whole number, so
									' "2.5" is kept as 2.5 under the invariant culture.
									.Parameters.AddWithValue("@Quantity", Convert.ToDecimal(objSub.Quantity, System.Globalization.CultureInfo.InvariantCulture))
									FieldName += ",Quantity"
									FieldValue += ",@Quantity"
								End If

								If objSub.UnitOfMeasure <> "" Then
									.Parameters.AddWithValue("@UnitOfMeasure", objSub.UnitOfMeasure)
									FieldName += ",UnitOfMeasure"
									FieldValue += ",@UnitOfMeasure"
								End If

								If objSub.OverrideUOMSetRef_ListID <> "" Then
									.Parameters.AddWithValue("@OverrideUOMSetRef_ListID", objSub.OverrideUOMSetRef_ListID)
									FieldName += ",OverrideUOMSetRef_ListID"
									FieldValue += ",@OverrideUOMSetRef_ListID"
								End If

								If objSub.OverrideUOMSetRef_FullName <> "" Then
									.Parameters.AddWithValue("@OverrideUOMSetRef_FullName", objSub.OverrideUOMSetRef_FullName)
									FieldName += ",OverrideUOMSetRef_FullName"
									FieldValue += ",@OverrideUOMSetRef_FullName"
								End If
								' Cost and Amount are each parsed and stored as given. Nothing
								' here derives Amount from Quantity times Cost or checks that they
								' agree.
								If objSub.Cost <> "" Then
									.Parameters.AddWithValue("@Cost", Convert.ToDecimal(objSub.Cost, System.Globalization.CultureInfo.InvariantCulture))
									FieldName += ",Cost"
									FieldValue += ",@Cost"
								End If

								If objSub.Amount <> "" Then
									.Parameters.AddWithValue("@Amount", Convert.ToDecimal(objSub.Amount, System.Globalization.CultureInfo.InvariantCulture))
									FieldName += ",Amount"
									FieldValue += ",@Amount"
								End If

								If objSub.CustomerRef_ListID <> "" Then
									.Parameters.AddWithValue("@CustomerRef_ListID", objSub.CustomerRef_ListID)
									FieldName += ",CustomerRef_ListID"
									FieldValue += ",@CustomerRef_ListID"
								End If

								If objSub.CustomerRef_FullName <> "" Then
									.Parameters.AddWithValue("@CustomerRef_FullName", objSub.CustomerRef_FullName)
									FieldName += ",CustomerRef_FullName"
									FieldValue += ",@CustomerRef_FullName"
								End If

								If objSub.ClassRef_ListID <> "" Then
									.Parameters.AddWithValue("@ClassRef_ListID", objSub.ClassRef_ListID)
									FieldName += ",ClassRef_ListID"
									FieldValue += ",@ClassRef_ListID"
								End If

								If objSub.ClassRef_FullName <> "" Then
									.Parameters.AddWithValue("@ClassRef_FullName", objSub.ClassRef_FullName)
									FieldName += ",ClassRef_FullName"
									FieldValue += ",@ClassRef_FullName"
								End If

								If objSub.SalesTaxCodeRef_ListID <> "" Then
									.Parameters.AddWithValue("@SalesTaxCodeRef_ListID", objSub.SalesTaxCodeRef_ListID)
									FieldName += ",SalesTaxCodeRef_ListID"
									FieldValue += ",@SalesTaxCodeRef_ListID"
								End If

								If objSub.SalesTaxCodeRef_FullName <> "" Then
									.Parameters.AddWithValue("@SalesTaxCodeRef_FullName", objSub.SalesTaxCodeRef_FullName)
									FieldName += ",SalesTaxCodeRef_FullName"
									FieldValue += ",@SalesTaxCodeRef_FullName"
								End If

								If objSub.BillableStatus <> "" Then
									.Parameters.AddWithValue("@BillableStatus", objSub.BillableStatus)
									FieldName += ",BillableStatus"
									FieldValue += ",@BillableStatus"
								End If

								' LinkedTxnID and LinkedTxnLineID are copied from the line as
								' text; nothing here checks that the linked transaction exists.
								If objSub.LinkedTxnID <> "" Then
									.Parameters.AddWithValue("@LinkedTxnID", objSub.LinkedTxnID)
									FieldName += ",LinkedTxnID"
									FieldValue += ",@LinkedTxnID"
								End If

								If objSub.LinkedTxnLineID <> "" Then
									.Parameters.AddWithValue("@LinkedTxnLineID", objSub.LinkedTxnLineID)
									FieldName += ",LinkedTxnLineID"
									FieldValue += ",@LinkedTxnLineID"
								End If

								If objSub.CustomField1 <> "" Then
									.Parameters.AddWithValue("@CustomField1", objSub.CustomField1)
									FieldName += ",CustomField1"
									FieldValue += ",@CustomField1"
								End If

								If objSub.CustomField2 <> "" Then
									.Parameters.AddWithValue("@CustomField2", objSub.CustomField2)
									FieldName += ",CustomField2"
									FieldValue += ",@CustomField2"
								End If

								If objSub.CustomField3 <> "" Then
									.Parameters.AddWithValue("@CustomField3", objSub.CustomField3)
									FieldName += ",CustomField3"
									FieldValue += ",@CustomField3"
								End If

								If objSub.CustomField4 <> "" Then
									.Parameters.AddWithValue("@CustomField4", objSub.CustomField4)
									FieldName += ",CustomField4"
									FieldValue += ",@CustomField4"
								End If

								If objSub.CustomField5 <> "" Then
									.Parameters.AddWithValue("@CustomField5", objSub.CustomField5)
									FieldName += ",CustomField5"
									FieldValue += ",@CustomField5"
								End If

								If objSub.CustomField6 <> "" Then
									.Parameters.AddWithValue("@CustomField6", objSub.CustomField6)
									FieldName += ",CustomField6"
									FieldValue += ",@CustomField6"
								End If

								If objSub.CustomField7 <> "" Then
									.Parameters.AddWithValue("@CustomField7", objSub.CustomField7)
									FieldName += ",CustomField7"
									FieldValue += ",@CustomField7"
								End If

								If objSub.CustomField8 <> "" Then
									.Parameters.AddWithValue("@CustomField8", objSub.CustomField8)
									FieldName += ",CustomField8"
									FieldValue += ",@CustomField8"
								End If

								If objSub.CustomField9 <> "" Then
									.Parameters.AddWithValue("@CustomField9", objSub.CustomField9)
									FieldName += ",CustomField9"
									FieldValue += ",@CustomField9"
								End If

								If objSub.CustomField10 <> "" Then
									.Parameters.AddWithValue("@CustomField10", objSub.CustomField10)
									FieldName += ",CustomField10"
									FieldValue += ",@CustomField10"
								End If

								If objSub.CustomField11 <> "" Then
									.Parameters.AddWithValue("@CustomField11", objSub.CustomField11)
									FieldName += ",CustomField11"
									FieldValue += ",@CustomField11"
								End If

								If objSub.CustomField12 <> "" Then
									.Parameters.AddWithValue("@CustomField12", objSub.CustomField12)
									FieldName += ",CustomField12"
									FieldValue += ",@CustomField12"
								End If

								If objSub.CustomField13 <> "" Then
									.Parameters.AddWithValue("@CustomField13", objSub.CustomField13)
									FieldName += ",CustomField13"
									FieldValue += ",@CustomField13"
								End If

								If objSub.CustomField14 <> "" Then
									.Parameters.AddWithValue("@CustomField14", objSub.CustomField14)
									FieldName += ",CustomField14"
									FieldValue += ",@CustomField14"
								End If

								If objSub.CustomField15 <> "" Then
									.Parameters.AddWithValue("@CustomField15", objSub.CustomField15)
									FieldName += ",CustomField15"
									FieldValue += ",@CustomField15"
								End If

								If objSub.PARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@PARENT_IDKEY", objSub.PARENT_IDKEY)
									FieldName += ",PARENT_IDKEY"
									FieldValue += ",@PARENT_IDKEY"
								End If

								' Of the tables written in this method, only itemlineret receives
								' GroupPARENT_IDKEY, for both top-level and nested lines. The
								' value comes from the line object and follows the same non-empty
								' rule as every other field.
								If objSub.GroupPARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@GroupPARENT_IDKEY", objSub.GroupPARENT_IDKEY)
									FieldName += ",GroupPARENT_IDKEY"
									FieldValue += ",@GroupPARENT_IDKEY"
								End If

								If CStr(objSub.SeqNum) <> "" Then
									.Parameters.AddWithValue("@SeqNum", Integer.Parse(objSub.SeqNum))
									FieldName += ",SeqNum"
									FieldValue += ",@SeqNum"
								End If

								' Example: an item line with TxnLineID, ItemRef_ListID, Quantity
								' and Amount gives INSERT INTO itemlineret (
								' TxnLineID,ItemRef_ListID,Quantity,Amount ) VALUES (
								' @TxnLineID,@ItemRef_ListID,@Quantity,@Amount ).
								setValue = setValue & FieldName & " ) VALUES ( " & FieldValue & " )"

								.Connection = oConnSQL
								.CommandType = CommandType.Text
								.CommandText = setValue

							End With

							commandSQL.ExecuteNonQuery()
							commandSQL.Dispose()

						Catch ex As Exception
							If commandSQL IsNot Nothing Then commandSQL.Dispose()
							glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & objSub.TxnLineID & ". " & setValue & " " & ex.Message, gMyName, False)
							' The failure is logged under ItemLineRet with the item line's
							' TxnLineID.
							NewError("ItemLineRet", "Populating Sql server db", ex.Message, objSub.TxnLineID)
						End Try
					Next
				Else
					' A check with no top-level item lines still has the itemlineret rows stored
					' under its TxnID removed.
					DeleteChildRecordFromDB("itemlineret", obj.TxnID)
				End If
			Next
			' Each group line gets its own row in itemgrouplineret, and then its nested item lines
			' are replaced inside a transaction opened for that group alone.
			For Each obj In _checkList
				If obj.itemGroupLineRetList.Count > 0 Then
					' This is the last cancel check in the method. Once a group's nested lines
					' have begun, they always run through to commit or rollback.
					If gCancel Then
						RaiseEvent CancelEvent()
						Exit Sub
					End If
					' This pass runs after the item line pass above. Each group then clears and
					' rewrites its own nested item lines in itemlineret.
					DeleteChildRecordFromDB("itemgrouplineret", obj.TxnID)
					' Raised once per check with group lines; nested item lines raise no status
					' text of their own.
					RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
					k = 0
					For Each objSub In obj.itemGroupLineRetList
						Try
							k += 1
							' Progress counts group lines only; nested item lines inside a group
							' add nothing to k.
							RaiseEvent RecordEvent(k, obj.itemGroupLineRetList.Count)
							FieldName = ""
							FieldValue = ""
							' The group row uses the same FieldName, FieldValue and setValue
							' variables that the nested lines below overwrite.
							setValue = "INSERT INTO itemgrouplineret ( "

							commandSQL = New SqlCommand

							With commandSQL

								.Parameters.Clear()

								' TxnLineID opens both lists for the group row and later keys the
								' delete of its nested lines. A group line with an empty TxnLineID
								' gets malformed insert text and lands in the catch.
								If objSub.TxnLineID <> "" Then
									.Parameters.AddWithValue("@TxnLineID", objSub.TxnLineID)
									FieldName += "TxnLineID"
									FieldValue += "@TxnLineID"
								End If

								If objSub.ItemRef_ListID <> "" Then
									.Parameters.AddWithValue("@ItemRef_ListID", objSub.ItemRef_ListID)
									FieldName += ",ItemRef_ListID"
									FieldValue += ",@ItemRef_ListID"
								End If

								If objSub.ItemRef_FullName <> "" Then
									.Parameters.AddWithValue("@ItemRef_FullName", objSub.ItemRef_FullName)
									FieldName += ",ItemRef_FullName"
									FieldValue += ",@ItemRef_FullName"
								End If

								If objSub.ItemGroupRef_ListID <> "" Then
									.Parameters.AddWithValue("@ItemGroupRef_ListID", objSub.ItemGroupRef_ListID)
									FieldName += ",ItemGroupRef_ListID"
									FieldValue += ",@ItemGroupRef_ListID"
								End If

								If objSub.ItemGroupRef_FullName <> "" Then
									.Parameters.AddWithValue("@ItemGroupRef_FullName", objSub.ItemGroupRef_FullName)
									FieldName += ",ItemGroupRef_FullName"
									FieldValue += ",@ItemGroupRef_FullName"
								End If

								If objSub.Desc <> "" Then
									.Parameters.AddWithValue("@FooDesc", objSub.Desc)
									FieldName += ",[Desc]"
									FieldValue += ",@FooDesc"
								End If

								If objSub.Quantity <> "" Then
									.Parameters.AddWithValue("@Quantity", Convert.ToDecimal(objSub.Quantity, System.Globalization.CultureInfo.InvariantCulture))
									FieldName += ",Quantity"
									FieldValue += ",@Quantity"
								End If

								If objSub.UnitOfMeasure <> "" Then
									.Parameters.AddWithValue("@UnitOfMeasure", objSub.UnitOfMeasure)
									FieldName += ",UnitOfMeasure"
									FieldValue += ",@UnitOfMeasure"
								End If

								If objSub.OverrideUOMSetRef_ListID <> "" Then
									.Parameters.AddWithValue("@OverrideUOMSetRef_ListID", objSub.OverrideUOMSetRef_ListID)
									FieldName += ",OverrideUOMSetRef_ListID"
									FieldValue += ",@OverrideUOMSetRef_ListID"
								End If

								If objSub.OverrideUOMSetRef_FullName <> "" Then
									.Parameters.AddWithValue("@OverrideUOMSetRef_FullName", objSub.OverrideUOMSetRef_FullName)
									FieldName += ",OverrideUOMSetRef_FullName"
									FieldValue += ",@OverrideUOMSetRef_FullName"
								End If

								' TotalAmount is parsed with the invariant culture and stored as
								' given; it is not summed from the nested lines.
								If objSub.TotalAmount <> "" Then
									.Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(objSub.TotalAmount, System.Globalization.CultureInfo.InvariantCulture))
									FieldName += ",TotalAmount"
									FieldValue += ",@TotalAmount"
								End If

								If objSub.CustomField1 <> "" Then
									.Parameters.AddWithValue("@CustomField1", objSub.CustomField1)
									FieldName += ",CustomField1"
									FieldValue += ",@CustomField1"
								End If

								If objSub.CustomField2 <> "" Then
									.Parameters.AddWithValue("@CustomField2", objSub.CustomField2)
									FieldName += ",CustomField2"
									FieldValue += ",@CustomField2"
								End If

								If objSub.CustomField3 <> "" Then
									.Parameters.AddWithValue("@CustomField3", objSub.CustomField3)
									FieldName += ",CustomField3"
									FieldValue += ",@CustomField3"
								End If

								If objSub.CustomField4 <> "" Then
									.Parameters.AddWithValue("@CustomField4", objSub.CustomField4)
									FieldName += ",CustomField4"
									FieldValue += ",@CustomField4"
								End If

								If objSub.CustomField5 <> "" Then
									.Parameters.AddWithValue("@CustomField5", objSub.CustomField5)
									FieldName += ",CustomField5"
									FieldValue += ",@CustomField5"
								End If

								If objSub.CustomField6 <> "" Then
									.Parameters.AddWithValue("@CustomField6", objSub.CustomField6)
									FieldName += ",CustomField6"
									FieldValue += ",@CustomField6"
								End If

								If objSub.CustomField7 <> "" Then
									.Parameters.AddWithValue("@CustomField7", objSub.CustomField7)
									FieldName += ",CustomField7"
									FieldValue += ",@CustomField7"
								End If

								If objSub.CustomField8 <> "" Then
									.Parameters.AddWithValue("@CustomField8", objSub.CustomField8)
									FieldName += ",CustomField8"
									FieldValue += ",@CustomField8"
								End If

								If objSub.CustomField9 <> "" Then
									.Parameters.AddWithValue("@CustomField9", objSub.CustomField9)
									FieldName += ",CustomField9"
									FieldValue += ",@CustomField9"
								End If

								If objSub.CustomField10 <> "" Then
									.Parameters.AddWithValue("@CustomField10", objSub.CustomField10)
									FieldName += ",CustomField10"
									FieldValue += ",@CustomField10"
								End If

								If objSub.CustomField11 <> "" Then
									.Parameters.AddWithValue("@CustomField11", objSub.CustomField11)
									FieldName += ",CustomField11"
									FieldValue += ",@CustomField11"
								End If

								If objSub.CustomField12 <> "" Then
									.Parameters.AddWithValue("@CustomField12", objSub.CustomField12)
									FieldName += ",CustomField12"
									FieldValue += ",@CustomField12"
								End If

								If objSub.CustomField13 <> "" Then
									.Parameters.AddWithValue("@CustomField13", objSub.CustomField13)
									FieldName += ",CustomField13"
									FieldValue += ",@CustomField13"
								End If

								If objSub.CustomField14 <> "" Then
									.Parameters.AddWithValue("@CustomField14", objSub.CustomField14)
									FieldName += ",CustomField14"
									FieldValue += ",@CustomField14"
								End If

								If objSub.CustomField15 <> "" Then
									.Parameters.AddWithValue("@CustomField15", objSub.CustomField15)
									FieldName += ",CustomField15"
									FieldValue += ",@CustomField15"
								End If

								If objSub.PARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@PARENT_IDKEY", objSub.PARENT_IDKEY)
									FieldName += ",PARENT_IDKEY"
									FieldValue += ",@PARENT_IDKEY"
								End If

								If CStr(objSub.SeqNum) <> "" Then
									.Parameters.AddWithValue("@SeqNum", Integer.Parse(objSub.SeqNum))
									FieldName += ",SeqNum"
									FieldValue += ",@SeqNum"
								End If

								' Example: a group line with TxnLineID, ItemGroupRef_ListID and
								' TotalAmount gives INSERT INTO itemgrouplineret (
								' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
								' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount ).
								setValue = setValue & FieldName & " ) VALUES ( " & FieldValue & " )"

								.Connection = oConnSQL
								.CommandType = CommandType.Text
								.CommandText = setValue

							End With

							' The group row is inserted before BEGIN TRANSACTION, so it is written
							' outside the transaction and stays in itemgrouplineret even when a
							' nested line later fails and the transaction is rolled back.
							commandSQL.ExecuteNonQuery()
							' The group command is disposed before the nested loop reassigns
							' commandSQL, so each nested line can take a fresh command.
							commandSQL.Dispose()

							' Nested item lines of a group are cleared and rewritten under the
							' group line's TxnLineID, not the check's TxnID, in one transaction.
							' If one nested line fails, the delete and the lines inserted before
							' it are rolled back, so the group keeps the nested lines it had. The
							' error is logged under ItemGroupLine with the group's TxnLineID. No
							' progress event or cancel check runs in this nested loop.
							ExecSQLServerTxnText("BEGIN TRANSACTION")
							' The delete runs for every group row that was inserted, even one with
							' an empty nested list. For such a group the transaction holds only
							' this delete, and the COMMIT below then leaves the group with no
							' nested lines.
							DeleteChildRecordFromDB("itemlineret", objSub.TxnLineID)
							' This loop is reached only after the group row itself was inserted.
							' If that insert threw, control goes to the catch and none of these
							' nested lines are cleared or written.
							For Each objSubSub In objSub.itemLineRetList
								' setValue now holds nested-line text, so a failure on the group
								' row and a failure on a nested line log different statements
								' under the same group TxnLineID.
								FieldName = ""
								FieldValue = ""
								setValue = "INSERT INTO itemlineret ( "

								' A fresh command for each nested line. The previous nested
								' command was disposed after it ran.
								commandSQL = New SqlCommand

								With commandSQL

									.Parameters.Clear()

									' Nested lines build their statement the same way as top-level
									' item lines. setValue is overwritten for each line, so a
									' failure logs the nested line's text under the group's
									' TxnLineID.
									If objSubSub.TxnLineID <> "" Then
										' Nested lines also need a non-empty TxnLineID for
										' well-formed text, because every later field brings a
										' leading comma.
										.Parameters.AddWithValue("@TxnLineID", objSubSub.TxnLineID)
										FieldName += "TxnLineID"
										FieldValue += "@TxnLineID"
									End If

									If objSubSub.ItemRef_ListID <> "" Then
										.Parameters.AddWithValue("@ItemRef_ListID", objSubSub.ItemRef_ListID)
										FieldName += ",ItemRef_ListID"
										FieldValue += ",@ItemRef_ListID"
									End If

									If objSubSub.ItemRef_FullName <> "" Then
										.Parameters.AddWithValue("@ItemRef_FullName", objSubSub.ItemRef_FullName)
										FieldName += ",ItemRef_FullName"
										FieldValue += ",@ItemRef_FullName"
									End If

									If objSubSub.SalesRepRef_ListID <> "" Then
										.Parameters.AddWithValue("@SalesRepRef_ListID", objSubSub.SalesRepRef_ListID)
										FieldName += ",SalesRepRef_ListID"
										FieldValue += ",@SalesRepRef_ListID"
									End If

									If objSubSub.SalesRepRef_FullName <> "" Then
										.Parameters.AddWithValue("@SalesRepRef_FullName", objSubSub.SalesRepRef_FullName)
										FieldName += ",SalesRepRef_FullName"
										FieldValue += ",@SalesRepRef_FullName"
									End If

									If objSubSub.InvSiteRef_ListID <> "" Then
										.Parameters.AddWithValue("@InvSiteRef_ListID", objSubSub.InvSiteRef_ListID)
										FieldName += ",InvSiteRef_ListID"
										FieldValue += ",@InvSiteRef_ListID"
									End If

									If objSubSub.InvSiteRef_FullName <> "" Then
										.Parameters.AddWithValue("@InvSiteRef_FullName", objSubSub.InvSiteRef_FullName)
										FieldName += ",InvSiteRef_FullName"
										FieldValue += ",@InvSiteRef_FullName"
									End If

									If objSubSub.InvSiteLocRef_ListID <> "" Then
										.Parameters.AddWithValue("@InvSiteLocRef_ListID", objSubSub.InvSiteLocRef_ListID)
										FieldName += ",InvSiteLocRef_ListID"
										FieldValue += ",@InvSiteLocRef_ListID"
									End If

									If objSubSub.InvSiteLocRef_FullName <> "" Then
										.Parameters.AddWithValue("@InvSiteLocRef_FullName", objSubSub.InvSiteLocRef_FullName)
										FieldName += ",InvSiteLocRef_FullName"
										FieldValue += ",@InvSiteLocRef_FullName"
									End If
									If objSubSub.SerialNumber <> "" Then
										.Parameters.AddWithValue("@SerialNumber", objSubSub.SerialNumber)
										FieldName += ",SerialNumber"
										FieldValue += ",@SerialNumber"
									End If

									If objSubSub.LotNumber <> "" Then
										.Parameters.AddWithValue("@LotNumber", objSubSub.LotNumber)
										FieldName += ",LotNumber"
										FieldValue += ",@LotNumber"
									End If

									If objSubSub.Desc <> "" Then
										' Same @FooDesc and [Desc] pairing as the top-level item
										' line insert.
										.Parameters.AddWithValue("@FooDesc", objSubSub.Desc)
										FieldName += ",[Desc]"
										FieldValue += ",@FooDesc"
									End If

									If objSubSub.Quantity <> "" Then
										' Nested quantities and amounts use the same
										' invariant-culture decimal parsing as top-level lines.
										.Parameters.AddWithValue("@Quantity", Convert.ToDecimal(objSubSub.Quantity, System.Globalization.CultureInfo.InvariantCulture))
										FieldName += ",Quantity"
										FieldValue += ",@Quantity"
									End If

									If objSubSub.UnitOfMeasure <> "" Then
										.Parameters.AddWithValue("@UnitOfMeasure", objSubSub.UnitOfMeasure)
										FieldName += ",UnitOfMeasure"
										FieldValue += ",@UnitOfMeasure"
									End If

									If objSubSub.OverrideUOMSetRef_ListID <> "" Then
										.Parameters.AddWithValue("@OverrideUOMSetRef_ListID", objSubSub.OverrideUOMSetRef_ListID)
										FieldName += ",OverrideUOMSetRef_ListID"
										FieldValue += ",@OverrideUOMSetRef_ListID"
									End If

									If objSubSub.OverrideUOMSetRef_FullName <> "" Then
										.Parameters.AddWithValue("@OverrideUOMSetRef_FullName", objSubSub.OverrideUOMSetRef_FullName)
										FieldName += ",OverrideUOMSetRef_FullName"
										FieldValue += ",@OverrideUOMSetRef_FullName"
									End If
									If objSubSub.Cost <> "" Then
										.Parameters.AddWithValue("@Cost", Convert.ToDecimal(objSubSub.Cost, System.Globalization.CultureInfo.InvariantCulture))
										FieldName += ",Cost"
										FieldValue += ",@Cost"
									End If

									If objSubSub.Amount <> "" Then
										.Parameters.AddWithValue("@Amount", Convert.ToDecimal(objSubSub.Amount, System.Globalization.CultureInfo.InvariantCulture))
										FieldName += ",Amount"
										FieldValue += ",@Amount"
									End If

									If objSubSub.CustomerRef_ListID <> "" Then
										.Parameters.AddWithValue("@CustomerRef_ListID", objSubSub.CustomerRef_ListID)
										FieldName += ",CustomerRef_ListID"
										FieldValue += ",@CustomerRef_ListID"
									End If

									If objSubSub.CustomerRef_FullName <> "" Then
										.Parameters.AddWithValue("@CustomerRef_FullName", objSubSub.CustomerRef_FullName)
										FieldName += ",CustomerRef_FullName"
										FieldValue += ",@CustomerRef_FullName"
									End If

									If objSubSub.ClassRef_ListID <> "" Then
										.Parameters.AddWithValue("@ClassRef_ListID", objSubSub.ClassRef_ListID)
										FieldName += ",ClassRef_ListID"
										FieldValue += ",@ClassRef_ListID"
									End If

									If objSubSub.ClassRef_FullName <> "" Then
										.Parameters.AddWithValue("@ClassRef_FullName", objSubSub.ClassRef_FullName)
										FieldName += ",ClassRef_FullName"
										FieldValue += ",@ClassRef_FullName"
									End If

									If objSubSub.SalesTaxCodeRef_ListID <> "" Then
										.Parameters.AddWithValue("@SalesTaxCodeRef_ListID", objSubSub.SalesTaxCodeRef_ListID)
										FieldName += ",SalesTaxCodeRef_ListID"
										FieldValue += ",@SalesTaxCodeRef_ListID"
									End If

									If objSubSub.SalesTaxCodeRef_FullName <> "" Then
										.Parameters.AddWithValue("@SalesTaxCodeRef_FullName", objSubSub.SalesTaxCodeRef_FullName)
										FieldName += ",SalesTaxCodeRef_FullName"
										FieldValue += ",@SalesTaxCodeRef_FullName"
									End If

									If objSubSub.BillableStatus <> "" Then
										.Parameters.AddWithValue("@BillableStatus", objSubSub.BillableStatus)
										FieldName += ",BillableStatus"
										FieldValue += ",@BillableStatus"
									End If

									If objSubSub.LinkedTxnID <> "" Then
										.Parameters.AddWithValue("@LinkedTxnID", objSubSub.LinkedTxnID)
										FieldName += ",LinkedTxnID"
										FieldValue += ",@LinkedTxnID"
									End If

									If objSubSub.LinkedTxnLineID <> "" Then
										.Parameters.AddWithValue("@LinkedTxnLineID", objSubSub.LinkedTxnLineID)
										FieldName += ",LinkedTxnLineID"
										FieldValue += ",@LinkedTxnLineID"
									End If

									If objSubSub.CustomField1 <> "" Then
										.Parameters.AddWithValue("@CustomField1", objSubSub.CustomField1)
										FieldName += ",CustomField1"
										FieldValue += ",@CustomField1"
									End If

									If objSubSub.CustomField2 <> "" Then
										.Parameters.AddWithValue("@CustomField2", objSubSub.CustomField2)
										FieldName += ",CustomField2"
										FieldValue += ",@CustomField2"
									End If

									If objSubSub.CustomField3 <> "" Then
										.Parameters.AddWithValue("@CustomField3", objSubSub.CustomField3)
										FieldName += ",CustomField3"
										FieldValue += ",@CustomField3"
									End If

									If objSubSub.CustomField4 <> "" Then
										.Parameters.AddWithValue("@CustomField4", objSubSub.CustomField4)
										FieldName += ",CustomField4"
										FieldValue += ",@CustomField4"
									End If

									If objSubSub.CustomField5 <> "" Then
										.Parameters.AddWithValue("@CustomField5", objSubSub.CustomField5)
										FieldName += ",CustomField5"
										FieldValue += ",@CustomField5"
									End If

									If objSubSub.CustomField6 <> "" Then
										.Parameters.AddWithValue("@CustomField6", objSubSub.CustomField6)
										FieldName += ",CustomField6"
										FieldValue += ",@CustomField6"
									End If

									If objSubSub.CustomField7 <> "" Then
										.Parameters.AddWithValue("@CustomField7", objSubSub.CustomField7)
										FieldName += ",CustomField7"
										FieldValue += ",@CustomField7"
									End If

									If objSubSub.CustomField8 <> "" Then
										.Parameters.AddWithValue("@CustomField8", objSubSub.CustomField8)
										FieldName += ",CustomField8"
										FieldValue += ",@CustomField8"
									End If

									If objSubSub.CustomField9 <> "" Then
										.Parameters.AddWithValue("@CustomField9", objSubSub.CustomField9)
										FieldName += ",CustomField9"
										FieldValue += ",@CustomField9"
									End If

									If objSubSub.CustomField10 <> "" Then
										.Parameters.AddWithValue("@CustomField10", objSubSub.CustomField10)
										FieldName += ",CustomField10"
										FieldValue += ",@CustomField10"
									End If

									If objSubSub.CustomField11 <> "" Then
										.Parameters.AddWithValue("@CustomField11", objSubSub.CustomField11)
										FieldName += ",CustomField11"
										FieldValue += ",@CustomField11"
									End If

									If objSubSub.CustomField12 <> "" Then
										.Parameters.AddWithValue("@CustomField12", objSubSub.CustomField12)
										FieldName += ",CustomField12"
										FieldValue += ",@CustomField12"
									End If

									If objSubSub.CustomField13 <> "" Then
										.Parameters.AddWithValue("@CustomField13", objSubSub.CustomField13)
										FieldName += ",CustomField13"
										FieldValue += ",@CustomField13"
									End If

									If objSubSub.CustomField14 <> "" Then
										.Parameters.AddWithValue("@CustomField14", objSubSub.CustomField14)
										FieldName += ",CustomField14"
										FieldValue += ",@CustomField14"
									End If

									If objSubSub.CustomField15 <> "" Then
										.Parameters.AddWithValue("@CustomField15", objSubSub.CustomField15)
										FieldName += ",CustomField15"
										FieldValue += ",@CustomField15"
									End If

									If objSubSub.PARENT_IDKEY <> "" Then
										.Parameters.AddWithValue("@PARENT_IDKEY", objSubSub.PARENT_IDKEY)
										FieldName += ",PARENT_IDKEY"
										FieldValue += ",@PARENT_IDKEY"
									End If

									If objSubSub.GroupPARENT_IDKEY <> "" Then
										' GroupPARENT_IDKEY comes from the nested line object;
										' nothing here copies the group's TxnLineID into it, so
										' the stored link is whatever value the line already
										' holds.
										.Parameters.AddWithValue("@GroupPARENT_IDKEY", objSubSub.GroupPARENT_IDKEY)
										FieldName += ",GroupPARENT_IDKEY"
										FieldValue += ",@GroupPARENT_IDKEY"
									End If

									If CStr(objSubSub.SeqNum) <> "" Then
										' A nested SeqNum that fails Integer.Parse throws inside
										' the open transaction, so it rolls back every nested line
										' of this group, not just this one.
										.Parameters.AddWithValue("@SeqNum", Integer.Parse(objSubSub.SeqNum))
										FieldName += ",SeqNum"
										FieldValue += ",@SeqNum"
									End If

									' Example: a nested line with TxnLineID and Amount gives
									' INSERT INTO itemlineret ( TxnLineID,Amount ) VALUES (
									' @TxnLineID,@Amount ).
									setValue = setValue & FieldName & " ) VALUES ( " & FieldValue & " )"

									.Connection = oConnSQL
									.CommandType = CommandType.Text
									.CommandText = setValue

								End With

								' A throw here skips the rest of the nested list and the COMMIT;
								' control goes straight to the catch.
								commandSQL.ExecuteNonQuery()
								commandSQL.Dispose()
							Next
							' COMMIT is reached only when the delete and every nested insert for
							' this group succeeded. It runs once per group line, so each group
							' commits independently of the others.
							ExecSQLServerTxnText("COMMIT TRANSACTION")

						Catch ex As Exception
							' commandSQL may hold the group command, already disposed on success,
							' or the nested command that failed; either way it is disposed here.
							If commandSQL IsNot Nothing Then commandSQL.Dispose()
							' Rollback runs for every failure caught here, including failures
							' before BEGIN TRANSACTION, such as a group row whose values could not
							' be converted or whose insert was rejected.
							RollbackSQLServerTxn()
							' Depending on where the failure happened, setValue holds either the
							' group's INSERT text or the failing nested line's INSERT text.
							glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & objSub.TxnLineID & ". " & setValue & " " & ex.Message, gMyName, False)
							' Only this group is abandoned; the loop continues with the check's
							' next group line.
							NewError("ItemGroupLine", "Populating Sql server db", ex.Message, objSub.TxnLineID)
						End Try
					Next
				Else
					' Only the group rows stored under the check's TxnID are deleted here. For a
					' check with no group lines, no per-group delete of nested item lines runs.
					DeleteChildRecordFromDB("itemgrouplineret", obj.TxnID)
				End If
			Next
		End If
	End Sub
#End Region
End Class
