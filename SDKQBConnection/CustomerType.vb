' Holds one customer-type record as strings and turns it into request XML. SetDataFromDB loads the
' fields from a database row and stores the ListID in gIDKEYUpdating, which every error handler
' here reports. CheckBeforeSend_AddRq and BuildXml_AddRq only read the loaded fields, so they give
' meaningful results only after SetDataFromDB. BuildXml_AddRq writes into the shared gXmlBuilder
' rather than returning XML.
Imports EDSDKCore
Imports DBTYPE = Enumerations.DBTYPE

Public Class CustomerType
	Public ListID As String
	Public TimeCreated As String
	Public TimeModified As String
	Public EditSequence As String
	Public Name As String
	Public FullName As String
	Public IsActive As String
	Public ParentRef_ListID As String
	Public ParentRef_FullName As String
	Public Sublevel As String
	Public UserData As String
	Public Operation As String

	''' <summary>
	''' Every field starts as "" because the other methods treat "" as absent; an unloaded field is
	''' skipped rather than sent.
	''' </summary>
	Public Sub New()
		'Initialize all strings to empty.
		ListID = ""
		TimeCreated = ""
		TimeModified = ""
		EditSequence = ""
		Name = ""
		FullName = ""
		IsActive = ""
		ParentRef_ListID = ""
		ParentRef_FullName = ""
		Sublevel = ""
		UserData = ""
		Operation = ""
	End Sub

	Public Sub SetDataFromDB(ByRef dr As Object)
		Try
			'Given a sql record, extract all the information to the QB variables.
			If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
			' Set straight after ListID so that a failure on any later column is logged with this
			' record's ListID; if reading ListID itself fails, the previous record's key is
			' reported.
			gIDKEYUpdating = ListID
			If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
			If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
			If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
			If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
			If IsDBNull(dr("FullName")) Then FullName = "" Else FullName = dr("FullName")
			If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
			If IsDBNull(dr("ParentRef_ListID")) Then ParentRef_ListID = "" Else ParentRef_ListID = dr("ParentRef_ListID")
			If IsDBNull(dr("ParentRef_FullName")) Then ParentRef_FullName = "" Else ParentRef_FullName = dr("ParentRef_FullName")
			If IsDBNull(dr("Sublevel")) Then Sublevel = "" Else Sublevel = dr("Sublevel")
			If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
			' Stored lowercase, so "ADD" becomes "add".
			If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
		Catch ex As Exception
			' Failures are logged and not rethrown. Columns read before the failing one keep their
			' new values, and the later ones keep their old values.
			Call glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CustomerType: " & gIDKEYUpdating, gMyName, False)
			Call NewError("CustomerType", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
		End Try
	End Sub

	''' <summary>
	''' Returns "" when the record may be sent, otherwise the joined messages. On an exception it
	''' returns the exception text, so any non-empty result means do not send.
	''' </summary>
	Public Function CheckBeforeSend_AddRq() As String
		Try
			Dim temp As String = ""
			'Last-Minute checks intended to eliminate errors before sending.
			'Logic:
			'   A. To add a CustomerType record, you need to enter a name.
			If Name = "" Then
				temp &= "To add a CustomerType record, you need to enter a name."
			End If

			Return temp
		Catch ex As Exception
			Call glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CustomerType: " & gIDKEYUpdating, gMyName, False)
			Call NewError("CustomerType", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
			Return ex.Message
		End Try
	End Function

	''' <summary>
	''' Returns "" on success or the exception text on failure. Elements appended before a failure
	''' stay in gXmlBuilder.
	''' </summary>
	Public Function BuildXml_AddRq() As String
		Try
			With gXmlBuilder
				'1. Add every available field here to the XML.
				'The order of these fields is important. Do not change it.

				If Name <> "" Then .CreateElement("Name", Name)
				If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

				'OPEN [PARENTREF]
				If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
					' ParentRef is emitted only when at least one parent field is set.
					.OpenAggregateOnly("ParentRef", "", "", "")
					If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
					' ListID takes precedence: with ListID "80000001" and FullName "Retail", only
					' ListID is written.
					If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
					.EndAggregate("ParentRef")
				End If
				'CLOSE [PARENTREF]

			End With

			'Return Message to Module command.
			Return ""
		Catch ex As Exception
			Call glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CustomerType: " & gIDKEYUpdating, gMyName, False)
			Call NewError("CustomerType", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
			Return ex.Message
		End Try
	End Function

End Class
