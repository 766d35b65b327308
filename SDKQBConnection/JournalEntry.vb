''' <summary>
''' Holds one journal entry read from a database row and turns it into the body of an add or modify
''' request written through the shared gXmlBuilder. SetDataFromDB fills the string fields first, and
''' the check and build methods then read them together with the debit and credit line lists, which
''' this class never fills itself. In both build methods each line writes its own part after the
''' header fields, debits before credits. Every method catches its own exceptions, logs them with
''' the TxnID kept in gIDKEYUpdating, records them through NewError and returns the message instead
''' of throwing, so a non-empty result means failure.
''' </summary>
Public Class JournalEntry
	Public journalCreditLineRetList As New List(Of JournalCreditLineRet)
	Public journalDebitLineRetList As New List(Of JournalDebitLineRet)
	''' <summary>
	''' Every field is a string defaulting to "", and the builders treat "" as not set, so an empty
	''' field is left out of the request.
	''' </summary>
	Public TxnID As String = ""
	Public TimeCreated As String = ""
	Public TimeModified As String = ""
	Public EditSequence As String = ""
	Public TxnNumber As String = ""
	Public TxnDate As String = ""
	Public RefNumber As String = ""
	Public Memo As String = ""
	Public IsAdjustment As String = ""
	Public IsHomeCurrencyAdjustment As String = ""
	Public IsAmountsEnteredInHomeCurrency As String = ""
	Public CurrencyRef_ListID As String = ""
	Public CurrencyRef_FullName As String = ""
	Public ExchangeRate As String = ""
	Public ExternalGUID As String = ""
	Public UserData As String = ""
	Public Operation As String = ""

	''' <summary>
	''' dr is read late-bound by column name, and a NULL becomes "". If a column is missing, the
	''' exception stops the copy at that point, so earlier fields are set and later ones keep their
	''' previous values.
	''' </summary>
	Public Sub SetDataFromDB(ByRef dr As Object)
		Try
			If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
			' Stored in the global right after TxnID so that any error logged for this entry, here
			' or in the later methods, names it.
			gIDKEYUpdating = TxnID
			If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
			If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
			If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
			If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
			If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
			If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
			If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
			If IsDBNull(dr("IsAdjustment")) Then IsAdjustment = "" Else IsAdjustment = dr("IsAdjustment")
			If IsDBNull(dr("IsHomeCurrencyAdjustment")) Then IsHomeCurrencyAdjustment = "" Else IsHomeCurrencyAdjustment = dr("IsHomeCurrencyAdjustment")
			If IsDBNull(dr("IsAmountsEnteredInHomeCurrency")) Then IsAmountsEnteredInHomeCurrency = "" Else IsAmountsEnteredInHomeCurrency = dr("IsAmountsEnteredInHomeCurrency")
			If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
			If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
			If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
			If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
			If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
			' Only this field is lowercased, so callers can compare the operation without regard
			' to case.
			If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. JournalEntry: " & gIDKEYUpdating, gMyName)
			NewError("JournalEntry", "SetDataFromDB", ex.Message, gIDKEYUpdating)
		End Try
	End Sub

	''' <summary>
	''' Returns "" unless an exception occurs, in which case it returns the exception message.
	''' </summary>
	Public Function CheckBeforeSend_AddRq() As String
		Try
			Dim errStr As String
			errStr = ""

			CheckBeforeSend_AddRq = errStr
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. JournalEntry: " & gIDKEYUpdating, gMyName)
			NewError("JournalEntry", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try
	End Function

	Public Function CheckBeforeSend_ModRq() As String
		Try
			Dim errStr As String
			errStr = ""

			' Messages are appended without a separator, so missing both values gives one string
			' holding both sentences; an empty result means the entry passed.
			If TxnID = "" Then errStr = errStr & "To update a JournalEntry record, you have to provide a valid TxnID."
			If EditSequence = "" Then errStr = errStr & "To update a JournalEntry record, you have to provide a valid EditSequence."

			' Each debit line, then each credit line, is handed errStr to add its own findings,
			' and the value returned is errStr after all of them.
			For Each jDeb In journalDebitLineRetList
				jDeb.CheckBeforeSend_ModRq(errStr)
			Next

			For Each jCred In journalCreditLineRetList
				jCred.CheckBeforeSend_ModRq(errStr)
			Next

			CheckBeforeSend_ModRq = errStr
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. JournalEntry: " & gIDKEYUpdating, gMyName)
			NewError("JournalEntry", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try
	End Function

	''' <summary>
	''' Writes only the inner elements into the shared builder and opens no enclosing element
	''' itself; the order of the calls is the order of the elements in the output.
	''' </summary>
	Public Function BuildXml_AddRq() As String
		Try
			Dim xb As XMLBLDR
			xb = gXmlBuilder

			' TxnDate is written only when QBFormatDate gives a non-empty result, so a value it
			' cannot format is dropped rather than sent.
			If TxnDate <> "" Then If xb.QBFormatDate(TxnDate) <> "" Then xb.CreateElement("TxnDate", xb.QBFormatDate(TxnDate))
			If RefNumber <> "" Then xb.CreateElement("RefNumber", RefNumber)
			If IsAdjustment <> "" Then xb.CreateElement("IsAdjustment", xb.QBFormatBoolean(IsAdjustment))
			' A home-currency adjustment excludes the currency fields: with "True" only this
			' element is written, while with "" or "False" the else branch writes
			' IsAmountsEnteredInHomeCurrency, CurrencyRef and ExchangeRate when they are set.
			If IsHomeCurrencyAdjustment <> "" And Not IsHomeCurrencyAdjustment = "False" Then
				xb.CreateElement("IsHomeCurrencyAdjustment", xb.QBFormatBoolean(IsHomeCurrencyAdjustment))
			Else
				If IsAmountsEnteredInHomeCurrency <> "" And Not IsAmountsEnteredInHomeCurrency = "False" Then xb.CreateElement("IsAmountsEnteredInHomeCurrency", xb.QBFormatBoolean(IsAmountsEnteredInHomeCurrency))
				If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
					xb.OpenAggregateOnly("CurrencyRef", "", "", "")
					If CurrencyRef_ListID <> "" Then xb.CreateElement("ListID", CurrencyRef_ListID)
					' ListID wins: when both are set only ListID is written, so the reference
					' never carries both.
					If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then xb.CreateElement("FullName", CurrencyRef_FullName)
					xb.EndAggregate("CurrencyRef")
				End If
				' Decimal.Parse throws on a non-numeric rate such as "abc", which ends the build
				' through the Catch and leaves any elements already written in the builder.
				If ExchangeRate <> "" Then xb.CreateElement("ExchangeRate", xb.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
			End If

			If ExternalGUID <> "" Then xb.CreateElement("ExternalGUID", ExternalGUID)

			For Each jDeb In journalDebitLineRetList
				jDeb.BuildXml_AddRq()
			Next

			For Each jCred In journalCreditLineRetList
				jCred.BuildXml_AddRq()
			Next
			' Clears only this local reference; gXmlBuilder itself keeps what was written.
			xb = Nothing

			BuildXml_AddRq = ""
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. JournalEntry: " & gIDKEYUpdating, gMyName)
			NewError("JournalEntry", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try
	End Function

	''' <summary>
	''' Unlike the add build, it starts with TxnID and EditSequence, writes no
	''' IsHomeCurrencyAdjustment or ExternalGUID, and writes the currency fields regardless of any
	''' adjustment flag.
	''' </summary>
	Public Function BuildXml_ModRq() As String
		Try
			Dim xb As XMLBLDR
			xb = gXmlBuilder

			If TxnID <> "" Then xb.CreateElement("TxnID", TxnID)
			If EditSequence <> "" Then xb.CreateElement("EditSequence", EditSequence)
			If TxnDate <> "" Then If xb.QBFormatDate(TxnDate) <> "" Then xb.CreateElement("TxnDate", xb.QBFormatDate(TxnDate))
			If RefNumber <> "" Then xb.CreateElement("RefNumber", RefNumber)
			If IsAdjustment <> "" Then xb.CreateElement("IsAdjustment", xb.QBFormatBoolean(IsAdjustment))
			' Written for any non-empty value, including "False", whereas the add build skips
			' "False".
			If IsAmountsEnteredInHomeCurrency <> "" Then xb.CreateElement("IsAmountsEnteredInHomeCurrency", xb.QBFormatBoolean(IsAmountsEnteredInHomeCurrency))
			If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
				xb.OpenAggregateOnly("CurrencyRef", "", "", "")
				If CurrencyRef_ListID <> "" Then xb.CreateElement("ListID", CurrencyRef_ListID)
				If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then xb.CreateElement("FullName", CurrencyRef_FullName)
				xb.EndAggregate("CurrencyRef")
			End If
			If ExchangeRate <> "" Then xb.CreateElement("ExchangeRate", xb.QBFormatDecimal(Decimal.Parse(ExchangeRate)))

			If journalDebitLineRetList.Count > 0 Or journalCreditLineRetList.Count > 0 Then
				For Each jDeb In journalDebitLineRetList
					jDeb.BuildXml_ModRq()
				Next

				For Each jCred In journalCreditLineRetList
					jCred.BuildXml_ModRq()
				Next
			End If
			xb = Nothing

			BuildXml_ModRq = ""
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: BuildXmlModRq. JournalEntry: " & gIDKEYUpdating, gMyName)
			NewError("JournalEntry", "BuildXmlModRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try
	End Function
End Class
