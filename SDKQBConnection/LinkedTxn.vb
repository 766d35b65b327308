''' <summary>
''' Holds one linked-transaction row, which SetDataFromDB copies from a late-bound database row into
''' strings plus an integer SeqNum, with NULL columns becoming "" or -1. TableNameQB also labels
''' errors passed to NewError. SeqNum is parsed in its own Try, so a bad value is only logged and
''' neither stops the copy nor reaches NewError.
''' </summary>
Public Class LinkedTxn
	Public Const TableNameQB As String = "LinkedTxn"
	Public Const TableNameDB As String = "linkedtxnret"

	Public TxnID As String = ""
	Public TxnType As String = ""
	Public TxnDate As String = ""
	Public RefNumber As String = ""
	Public LinkType As String = ""
	Public Amount As String = ""
	Public PARENT_IDKEY As String = ""
	Public SeqNum As Integer = -1

	Public Sub SetDataFromDB(ByRef dr As Object)
		Try
			If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
			If IsDBNull(dr("TxnType")) Then TxnType = "" Else TxnType = dr("TxnType")
			If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
			If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
			If IsDBNull(dr("LinkType")) Then LinkType = "" Else LinkType = dr("LinkType")
			If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
			If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")

			Try
				' For example "3" gives 3, while "x" throws, is logged, and SeqNum keeps its
				' current value, -1 on a new object.
				If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
			Catch ex As Exception
				glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName)
			End Try
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. LinkedTxn", gMyName)
			NewError(TableNameQB, "SetDataFromDB", ex.Message)
		End Try
	End Sub
End Class
