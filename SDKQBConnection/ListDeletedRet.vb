''' <summary>
''' Holds one deleted list record; all five fields start as "", and PrintData joins them into a
''' single line of labelled values separated by periods.
''' </summary>
Public Class ListDeletedRet
	Public ListDelType As String
	Public ListID As String
	Public TimeCreated As String
	Public TimeDeleted As String
	Public FullName As String
	Public Sub New()
		ListDelType = ""
		ListID = ""
		TimeCreated = ""
		TimeDeleted = ""
		FullName = ""
	End Sub

	Public Function PrintData()
		Return "ListDelType: " & ListDelType & ". ListID: " & ListID & ". TimeCreated: " & TimeCreated & ". TimeDeleted: " & TimeDeleted & ". FullName: " & FullName
	End Function
End Class
