' Copies QuickBooks time-tracking records into the configured database, either as a full load
' fetched in iterator blocks or as an incremental refresh. PopulateBlock asks for the first block
' and may recreate or empty the target table. It then keeps requesting blocks by iterator ID until
' its running count reaches the first block's count plus the remaining count. RefreshFromQB first
' removes rows for transactions QuickBooks reports as deleted, then sends a single refresh query.
' Both paths parse replies into timeTrackingList with WalkTimeTrackingQueryRs and pass it to
' SendResponseToDatabase, which picks a writer by database type, while shared globals such as
' gCancel, gRetCount and gStatusCode are read between steps.
Imports System.Data.OleDb
Imports Enumerations

Partial Public Class TimeTrackings

    ''' <summary>
    ''' Returns True only when every block was sent and AppendEndQuery ran; a cancel, a bad first
    ''' reply, a missing connection or an exception returns False.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try
            gRecordSent = 0
            mRecordCount = 0
            timeTrackingList = New List(Of TimeTracking)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' True marks the first request of an iteration; later requests in the loop pass False
            ' together with gIteratorID to continue the same iteration.
            GetRecordAndDataStart(TableNameQB, qbTableName.TimeTracking, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first reply is checked before the table is cleared.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            WalkTimeTrackingQueryRs(timeTrackingList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The connection is opened before the table is recreated or cleared, so a failed
            ' connection leaves it as it was.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating TimeTracking Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Only when gAppendData is "del" is the table rebuilt or emptied; any other value
            ' appends the new rows to those already stored.
            If (gAppendData = "del" And gCreateTablesFromScratch = True) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf (gAppendData = "del" And gCreateTablesFromScratch = False) Then
                DeleteRecordFromDB(TableNameDB)
            End If

            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(timeTrackingList)
            ' The total is the first block's count plus what QuickBooks reports as remaining, e.g.
            ' 500 returned and 1200 remaining gives 1700, so the loop below runs until
            ' mRecordCount reaches 1700.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            While mRecordCount < gtotalRecord

                timeTrackingList = New List(Of TimeTracking)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetRecordAndDataStart(TableNameQB, qbTableName.TimeTracking, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each block's count is added as soon as the reply arrives, before its records are
                ' parsed and sent.
                mRecordCount += Integer.Parse(gRetCount)
                WalkTimeTrackingQueryRs(timeTrackingList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(timeTrackingList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While
            ' A cancel raised during the last send returns here, so AppendEndQuery is skipped and
            ' the append is not closed.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block TimeTracking  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlock", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the refresh reply has status code "0" and its records were sent; the
    ''' two "no matching object" messages mean nothing changed and are logged as info but still
    ''' return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing TimeTracking Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing TimeTracking Table.")
            gRecordSent = 0
            timeTrackingList = New List(Of TimeTracking)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deleted transactions are purged before the refresh query; failures there are logged
            ' inside that method and do not stop the refresh.
            HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.TimeTracking)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty gResponse means no reply was received, and gStatusMessage holds the reason
            ' that is logged.
            If gResponse = "" Then
                glog.LogEntry(gError, "TimeTracking: " & gStatusMessage, gMyName)
                Return False
            End If


            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)
                WalkTimeTrackingQueryRs(timeTrackingList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' A refresh uses no iterator, so the total is just the size of this one reply's
                ' list.
                gtotalRecord = timeTrackingList.Count
                gRecordSent = 0

                ' mRefreshing is True only while the send runs; because SendResponseToDatabase
                ' catches its own exceptions, the flag is reset even when a write fails.
                mRefreshing = True
                SendResponseToDatabase(timeTrackingList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "TimeTracking table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = TimeTrackings.TableNameQB & " table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If
            glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & gStatusMessage, gMyName)

            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshFromQB", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted TimeTracking transactions and removes the matching database row
    ''' for each TxnID; errors are logged and recorded rather than rethrown.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.TimeTracking)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                ' A row is logged only when isDeleted is True after the delete call for that
                ' transaction.
                Dim isDeleted As Boolean = False
                For Each item As TxnDeletedRet In gTxnDeletedRetList
                    DeleteTxnRecordFromDB(TimeTrackings.TableNameDB, item.TxnID, isDeleted)
                    If isDeleted Then
                        glog.LogEntry(gInfo, item.PrintData, "TxnDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB TimeTracking table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Azure shares the SQL Server writer, and any database type not listed writes nothing;
    ''' exceptions are logged and recorded here rather than rethrown, so callers carry on to their
    ''' next step.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _timeTrackingList As List(Of TimeTracking))
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_timeTrackingList)
                Case Enumerations.DatabaseType.Azure, Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_timeTrackingList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_timeTrackingList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_timeTrackingList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending TimeTracking Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub


End Class
