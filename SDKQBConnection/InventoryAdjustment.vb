' Holds one inventory adjustment transaction and its adjustment lines, fills it from a database
' row, checks it, and writes its add or modify request into the shared gXmlBuilder. SetDataFromDB
' loads the header fields, and the line list is filled separately. The CheckBeforeSend functions
' gather validation messages from the header and, for an add, from each line. The BuildXml
' functions then write header elements in statement order and ask each line to append its own XML.
' Every method logs failures under gIDKEYUpdating, which SetDataFromDB sets from TxnID.
Imports SDKDatabase
Public Class InventoryAdjustment

	''' <summary>
	''' Adjustment lines, visited by CheckBeforeSend_AddRq and by both BuildXml functions.
	''' SetDataFromDB does not touch this list.
	''' </summary>
	Public inventoryAdjustmentLineRetList As New List(Of InventoryAdjustmentLineRet)
	Public TxnID As String = "", TimeCreated As String = "", TimeModified As String = "", EditSequence As String = "", TxnNumber As String = ""
	Public AccountRef_ListID As String = "", AccountRef_FullName As String = ""
	Public InvSiteRef_ListID As String = "", InvSiteRef_FullName As String = ""
	Public TxnDate As String = "", RefNumber As String = ""
	Public CustomerRef_ListID As String = "", CustomerRef_FullName As String = ""
	Public ClassRef_ListID As String = "", ClassRef_FullName As String = ""
	Public Memo As String = "", ExternalGUID As String = "", UserData As String = "", Operation As String = ""

	''' <summary>
	''' Each header field becomes "" when its column is DBNull. If a read throws, the error is
	''' logged, and the fields after the failing column keep whatever values they held before.
	''' </summary>
	Public Sub SetDataFromDB(ByRef dr)
		Try
			If IsDBNull(dr("TxnID")) = True Then TxnID = "" Else TxnID = dr("TxnID")
			' Set straight after TxnID so that any error logged later in this or the other methods
			' names this record. If TxnID itself fails to read, the previous record's key stays in
			' place.
			gIDKEYUpdating = TxnID
			If IsDBNull(dr("TimeCreated")) = True Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
			If IsDBNull(dr("TimeModified")) = True Then TimeModified = "" Else TimeModified = dr("TimeModified")
			If IsDBNull(dr("EditSequence")) = True Then EditSequence = "" Else EditSequence = dr("EditSequence")
			If IsDBNull(dr("TxnNumber")) = True Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
			If IsDBNull(dr("AccountRef_ListID")) = True Then AccountRef_ListID = "" Else AccountRef_ListID = dr("AccountRef_ListID")
			If IsDBNull(dr("AccountRef_FullName")) = True Then AccountRef_FullName = "" Else AccountRef_FullName = dr("AccountRef_FullName")
			If IsDBNull(dr("InvSiteRef_ListID")) = True Then InvSiteRef_ListID = "" Else InvSiteRef_ListID = dr("InvSiteRef_ListID")
			If IsDBNull(dr("InvSiteRef_FullName")) = True Then InvSiteRef_FullName = "" Else InvSiteRef_FullName = dr("InvSiteRef_FullName")
			If IsDBNull(dr("TxnDate")) = True Then TxnDate = "" Else TxnDate = dr("TxnDate")
			If IsDBNull(dr("RefNumber")) = True Then RefNumber = "" Else RefNumber = dr("RefNumber")
			If IsDBNull(dr("CustomerRef_ListID")) = True Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
			If IsDBNull(dr("CustomerRef_FullName")) = True Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
			If IsDBNull(dr("ClassRef_ListID")) = True Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
			If IsDBNull(dr("ClassRef_FullName")) = True Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
			If IsDBNull(dr("Memo")) = True Then Memo = "" Else Memo = dr("Memo")
			If IsDBNull(dr("ExternalGUID")) = True Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
			If IsDBNull(dr("UserData")) = True Then UserData = "" Else UserData = dr("UserData")
			' Lowercased, so "Add" and "ADD" are both stored as "add".
			If IsDBNull(dr("Operation")) = True Then Operation = "" Else Operation = LCase(dr("Operation"))

		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: " & "SetDataFromDB" & ". " & "InventoryAdjustment" & ": " & gIDKEYUpdating, gMyName, False)
			NewError("InventoryAdjustment", "SetDataFromDB", ex.Message, gIDKEYUpdating)
		End Try
	End Sub

	''' <summary>
	''' Returns all problems joined with no separator, so an empty string means the adjustment
	''' passed. On an exception it returns the exception message, which is also non-empty.
	''' </summary>
	Public Function CheckBeforeSend_AddRq() As String
		Try
			Dim builder As String = ""

			' An account reference needs only one of its two values.
			If AccountRef_ListID = "" And AccountRef_FullName = "" Then
				builder &= "To add an InventoryAdjustment, you need to enter a AccountRef ListID or FullName."
			End If

			' Each line's own add check is handed the same builder.
			For Each inventoryAdjustmentLineRet As InventoryAdjustmentLineRet In inventoryAdjustmentLineRetList
				inventoryAdjustmentLineRet.CheckBeforeSend_AddRq(builder)
			Next


			Return builder
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: " & "CheckBeforeSend_AddRq" & ". " & "InventoryAdjustment" & ": " & gIDKEYUpdating, gMyName, False)
			NewError("InventoryAdjustment", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try
	End Function

	''' <summary>
	''' Checks only the two keys a modify needs. The lines are not checked here, unlike the add
	''' check.
	''' </summary>
	Public Function CheckBeforeSend_ModRq() As String
		Try
			Dim builder As String = ""

			If TxnID = "" Then builder &= "To update an InventoryAdjustment record, you have to provide a valid TxnID."
			If EditSequence = "" Then builder &= "To update an InventoryAdjustment record, you have to provide a valid EditSequence."

			Return builder
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ".Method : " & "CheckBeforeSend_ModRq" & ". " & "InventoryAdjustment" & ": " & gIDKEYUpdating, gMyName, False)
			NewError("InventoryAdjustment", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try

	End Function

	''' <summary>
	''' The XML goes into the shared gXmlBuilder and is not returned. The result is "" on success or
	''' the exception message on failure, so anything already written before an exception stays in
	''' the builder.
	''' </summary>
	Public Function BuildXml_AddRq() As String
		Try
			With gXmlBuilder

				' ListID wins over FullName. With AccountRef_ListID "80000001-1" and
				' AccountRef_FullName "Adjustments", only <ListID> is written inside AccountRef.
				' With ListID empty, FullName is written instead. CustomerRef, ClassRef and
				' InventorySiteRef follow the same rule.
				If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
					.OpenAggregateOnly("AccountRef")
					If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
					If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
					.EndAggregate("AccountRef")
				End If

				' The date is written only when QBFormatDate gives a non-empty result, so a date
				' it rejects is dropped rather than sent raw.
				If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))

				If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)

				' Site references are sent only when gQBVersion is above 9 and multi-location
				' inventory is on. With gQBVersion = 9, any InvSiteRef values are ignored.
				If gQBVersion > 9 Then
					If Preferences.IsMultiLocationInventoryEnabled Then
						If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
							.OpenAggregateOnly("InventorySiteRef")
							If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
							If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then .CreateElement("FullName", InvSiteRef_FullName)
							.EndAggregate("InventorySiteRef")
						End If
					End If
				End If

				If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
					.OpenAggregateOnly("CustomerRef")
					If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
					If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
					.EndAggregate("CustomerRef")
				End If

				If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
					.OpenAggregateOnly("ClassRef")
					If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
					If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
					.EndAggregate("ClassRef")
				End If

				If Memo <> "" Then .CreateElement("Memo", Memo)

				If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)

				' Line XML is appended after all header elements, in list order.
				For Each Line As InventoryAdjustmentLineRet In inventoryAdjustmentLineRetList
					Line.BuildXml_AddRq()
				Next

			End With
			Return ""
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: " & "BuildXmlAddRq" & ". " & "InventoryAdjustment" & ": " & gIDKEYUpdating, gMyName, False)
			NewError("InventoryAdjustment", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try
	End Function

	''' <summary>
	''' Like BuildXml_AddRq, but it leads with TxnID and EditSequence, writes InventorySiteRef
	''' before TxnDate and RefNumber, and never writes ExternalGUID.
	''' </summary>
	Public Function BuildXml_ModRq() As String
		Try
			With gXmlBuilder

				' Empty keys are skipped here rather than rejected, because CheckBeforeSend_ModRq
				' is where missing keys are reported.
				If TxnID <> "" Then .CreateElement("TxnID", TxnID)
				If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)


				If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
					.OpenAggregateOnly("AccountRef")
					If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
					If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
					.EndAggregate("AccountRef")
				End If

				If gQBVersion > 9 Then
					If Preferences.IsMultiLocationInventoryEnabled Then
						If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
							.OpenAggregateOnly("InventorySiteRef")
							If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
							If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then .CreateElement("FullName", InvSiteRef_FullName)
							.EndAggregate("InventorySiteRef")
						End If
					End If
				End If

				' The same date guard as the add request: an unformattable date is left out.
				If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))

				If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)

				If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
					.OpenAggregateOnly("CustomerRef")
					If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
					If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
					.EndAggregate("CustomerRef")
				End If

				If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
					.OpenAggregateOnly("ClassRef")
					If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
					If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
					.EndAggregate("ClassRef")
				End If

				If Memo <> "" Then .CreateElement("Memo", Memo)

				' Each line writes its own modify XML, after every header element.
				For Each Line As InventoryAdjustmentLineRet In inventoryAdjustmentLineRetList
					Line.BuildXml_ModRq()
				Next

			End With
			Return ""
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: " & "BuildXml_ModRq" & ". " & "InventoryAdjustment" & ": " & gIDKEYUpdating, gMyName, False)
			NewError("InventoryAdjustment", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try
	End Function

End Class
