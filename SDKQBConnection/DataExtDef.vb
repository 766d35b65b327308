Imports EDSDKCore
Imports DBTYPE = Enumerations.DBTYPE

''' <summary>
''' Holds one custom-field definition row as strings. An empty string leaves that element out of the
''' request.
''' </summary>
Public Class DataExtDef
	Public DataExtID As String
	Public OwnerID As String
	Public DataExtName As String
	Public DataExtNewName As String
	Public DataExtType As String
	Public AssignToObject As String
	Public RemoveFromObject As String
	Public DataExtListRequire As String
	Public DataExtTxnRequire As String
	Public DataExtFormatString As String
	Public UserData As String
	Public Operation As String

	Public Sub New()
		'Initialize all strings to empty.
		DataExtID = ""
		' OwnerID and DataExtType start non-empty, and SetDataFromDB never reads them. The Add
		' checks for them therefore pass unless a caller clears them.
		OwnerID = "0"
		DataExtName = ""
		DataExtNewName = ""
		DataExtType = "STR255TYPE"
		AssignToObject = ""
		RemoveFromObject = ""
		DataExtListRequire = ""
		DataExtTxnRequire = ""
		DataExtFormatString = ""
		UserData = ""
		Operation = ""
	End Sub

	''' <summary>
	''' Errors here are logged with no record ID, because none is tracked for this type.
	''' </summary>
	Public Sub SetDataFromDB(ByRef dr As Object)
		Try
			'Given a sql record, extract all the information to the QB variables.
			If IsDBNull(dr("DataExtID")) Then DataExtID = "" Else DataExtID = dr("DataExtID")
			If IsDBNull(dr("DataExtName")) Then DataExtName = "" Else DataExtName = dr("DataExtName")
			If IsDBNull(dr("DataExtNewName")) Then DataExtNewName = "" Else DataExtNewName = dr("DataExtNewName")
			If IsDBNull(dr("AssignToObject")) Then AssignToObject = "" Else AssignToObject = dr("AssignToObject")
			If IsDBNull(dr("RemoveFromObject")) Then RemoveFromObject = "" Else RemoveFromObject = dr("RemoveFromObject")
			If IsDBNull(dr("DataExtListRequire")) Then DataExtListRequire = "" Else DataExtListRequire = dr("DataExtListRequire")
			If IsDBNull(dr("DataExtTxnRequire")) Then DataExtTxnRequire = "" Else DataExtTxnRequire = dr("DataExtTxnRequire")
			If IsDBNull(dr("DataExtFormatString")) Then DataExtFormatString = "" Else DataExtFormatString = dr("DataExtFormatString")
			If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
			If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
		Catch ex As Exception
			Call glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. DataExtDef", gMyName, False)
			Call NewError("DataExtDef", "SetDataFromDB", ex.Message, "", Nothing)
		End Try
	End Sub

	''' <summary>
	''' Returns "" when the record is ready to send. Messages are joined with no separator, so a
	''' record missing both DataExtName and OwnerID yields the two sentences run together.
	''' </summary>
	Public Function CheckBeforeSend_AddRq() As String
		Try
			Dim temp As String = ""
			'Last-Minute checks intended to eliminate errors before sending.
			'Logic:
			'   A. To add a DataExtDef record, you need to enter a DataExtName.
			'   B. Adding a DataExtDef record requires an OwnerID number ("0" OR "Given" tag number)
			'   C. Adding a DataExtDef record requires a DataExtType
			If DataExtName = "" Then
				temp &= "To add a DataExtDef record, you need to enter a DataExtName."
			End If
			If OwnerID = "" Then
				temp &= "To add a DataExtDef record, you need to enter an OwnerID."
			End If
			If DataExtType = "" Then
				temp &= "To add a DataExtDef record, you need to enter a DataExtType."
			End If
			Return temp
		Catch ex As Exception
			Call glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. DataExtDef", gMyName, False)
			Call NewError("DataExtDef", "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
			Return ex.Message
		End Try
	End Function

	''' <summary>
	''' Only DataExtName is required for an update. OwnerID and the object lists may be empty.
	''' </summary>
	Public Function CheckBeforeSend_ModRq() As String
		Try
			Dim temp As String = ""
			'Last-Minute checks intended to eliminate errors before sending.

			'Logic:
			'   A. To update a DataExtDef record, you need to enter a DataExtName.
			If DataExtName = "" Then
				temp &= "To update a DataExtDef record, you have to provide a valid DataExtName."
			End If
			Return temp
		Catch ex As Exception
			Call glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. DataExtDef", gMyName, False)
			Call NewError("DataExtDef", "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
			Return ex.Message
		End Try
	End Function

	''' <summary>
	''' Failures are logged and recorded, but nothing is returned. The caller cannot tell from this
	''' call whether all elements were written.
	''' </summary>
	Public Sub BuildXml_AddRq()
		Try
			With gXmlBuilder
				'1. Add every available field here to the Xml Document.
				'The order of these fields is important. Do not change it.

				If OwnerID <> "" Then .CreateElement("OwnerID", "0")
				If DataExtName <> "" Then .CreateElement("DataExtName", DataExtName)
				If DataExtType <> "" Then .CreateElement("DataExtType", "STR255TYPE")

				' AssignToObject holds colon-separated names. For example, "Customer:Vendor"
				' yields two AssignToObject elements. Empty pieces from "::" or a trailing colon
				' are skipped, and an empty field emits no element at all.
				Dim AssignToObjectArray() As String = Split(AssignToObject, ":")
				For Each obj As String In AssignToObjectArray
					If (obj <> "") And (obj <> ":") Then
						.CreateElement("AssignToObject", obj)
					End If
				Next

				If DataExtListRequire <> "" Then .CreateElement("DataExtListRequire", .QBFormatBoolean(DataExtListRequire))
				If DataExtTxnRequire <> "" Then .CreateElement("DataExtTxnRequire", .QBFormatBoolean(DataExtTxnRequire))
				If DataExtFormatString <> "" Then .CreateElement("DataExtFormatString", DataExtFormatString)
			End With
		Catch ex As Exception
			Call glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. DataExtDef", gMyName, False)
			Call NewError("DataExtDef", "BuildXmlAddRq", ex.Message, "", Nothing)
		End Try
	End Sub

	''' <summary>
	''' Failures are handled as in BuildXml_AddRq: they are logged and recorded, and nothing is
	''' returned.
	''' </summary>
	Public Sub BuildXml_ModRq()
		Try
			With gXmlBuilder
				'1. Add every available field here to the Xml Document.
				'The order of these fields is important. Do not change it.

				If OwnerID <> "" Then .CreateElement("OwnerID", OwnerID)
				If DataExtName <> "" Then .CreateElement("DataExtName", DataExtName)
				If DataExtNewName <> "" Then .CreateElement("DataExtNewName", DataExtNewName)

				Dim AssignToObjectArray() As String = Split(AssignToObject, ":")
				For Each obj As String In AssignToObjectArray
					If (obj <> "") And (obj <> ":") Then
						.CreateElement("AssignToObject", obj)
					End If
				Next

				' RemoveFromObject follows the same colon-separated rule as AssignToObject, so
				' "Customer:Vendor" yields two RemoveFromObject elements.
				Dim RemoveFromObjectArray() As String = Split(RemoveFromObject, ":")
				For Each obj As String In RemoveFromObjectArray
					If (obj <> "") And (obj <> ":") Then
						.CreateElement("RemoveFromObject", obj)
					End If
				Next

				If DataExtListRequire <> "" Then .CreateElement("DataExtListRequire", .QBFormatBoolean(DataExtListRequire))
				If DataExtTxnRequire <> "" Then .CreateElement("DataExtTxnRequire", .QBFormatBoolean(DataExtTxnRequire))
				If DataExtFormatString <> "" Then .CreateElement("DataExtFormatString", DataExtFormatString)
			End With
		Catch ex As Exception
			Call glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. DataExtDef", gMyName, False)
			Call NewError("DataExtDef", "BuildXml_ModRq", ex.Message, "", Nothing)
		End Try
	End Sub

End Class
