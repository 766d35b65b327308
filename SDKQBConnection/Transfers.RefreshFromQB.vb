' Brings the transfer table up to date with QuickBooks without clearing it. RefreshFromQB first
' runs HandlesDeletedTxnFromQB to remove local rows for transactions that QuickBooks reports
' deleted. It then sends the refresh query, parses the reply with WalkTransferQueryRs and writes
' the rows with mRefreshing set around the write.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Imports SDKQBConnection.Module_SDKCore

Partial Public Class Transfers

    ''' <summary>
    ''' Returns True only after status "0" and a write that was not cancelled. Both "no matching
    ''' object" messages are logged as information but still return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Transfer Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Transfer Table.")
            gRecordSent = 0

            transferList = New List(Of Transfer)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deletions are applied before the refresh query, and a failure inside
            ' HandlesDeletedTxnFromQB is logged there without stopping the refresh.
            HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "Transfer: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkTransferQueryRs(transferList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Progress counters restart from the parsed list size for this write.
                gtotalRecord = transferList.Count
                gRecordSent = 0
                ' mRefreshing is True only for this one SendResponseToDatabase call.
                mRefreshing = True
                SendResponseToDatabase(transferList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            End If

            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Transfer table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Transfer table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Transfer table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch e As System.Exception
            glog.LogEntry(gError, "Error Refreshing Transfer table. " & e.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", e.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the local row, by TxnID, for each entry in gTxnDeletedRetList. A PrintData log line
    ''' is written only when isTxnID is True after the delete call. A non-zero status skips every
    ''' delete.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                Dim isTxnID As Boolean = False
                For Each RecordTxnDeleted As TxnDeletedRet In gTxnDeletedRetList
                    DeleteTxnRecordFromDB(TableNameDB, RecordTxnDeleted.TxnID, isTxnID)
                    If isTxnID Then
                        glog.LogEntry(gInfo, RecordTxnDeleted.PrintData(), "TxnDeleted", False)
                    End If
                Next
            End If
            Return
        Catch e As System.Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Transfer table. " & e.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", e.Message, "", Nothing)
        End Try
    End Sub

End Class
