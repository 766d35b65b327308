' Deletes one received-payment transaction from QuickBooks and, when database refresh is on,
' removes its matching database row and child rows. It also writes a list of payments back to the
' database through the populate routine that matches the configured database type. Both methods
' depend on shared globals: the cancel flag, the request builder, and the status code, message and
' response text that the QuickBooks delete call leaves behind.
Imports System.Data.SqlClient
Imports Enumerations
Imports System.Data.OleDb
Imports SDKDatabase

Partial Public Class ReceivePayments

    Private Sub DeleteRecords(ByVal _tempReceivePayment As ReceivePayment)
        Try
            'write out each of the entries
            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            ' Cancellation is checked before any request is sent, so a cancelled run leaves both
            ' QuickBooks and the database untouched for this record.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'response
            DeleteTxnRecordFromQB(_tempReceivePayment.TxnID, ReceivePayments.TableNameQB)

            ' These lists are read right after the delete call and keyed by TxnID, pairing each
            ' request with its response and any QuickBooks error text.
            gRequestXmlList.Add(Tuple.Create(_tempReceivePayment.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempReceivePayment.TxnID, gResponse & gResponseQBError))

            'check the response status code, 0=ok, >0 is warning
            If (gStatusCode = "0") Then
                ' Counts up toward gRecordDeleteCount so listeners can show progress as "deleted
                ' of total".
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempReceivePayment.TxnID, gMyName, False)

                'Delete from DB
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(ReceivePayments.TableNameDB, _tempReceivePayment.TxnID, False)

                    'Delete Child records
                    DeleteChildRecordFromDB("appliedtotxnret", _tempReceivePayment.TxnID)

                    ' Linked-transaction rows are keyed by each applied transaction's TxnID, not
                    ' by the payment's own TxnID.
                    For Each dr As AppliedToTxnRet In _tempReceivePayment.appliedToTxnRetList
                        DeleteChildRecordFromDB("linkedtxnret", dr.TxnID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempReceivePayment.TxnID, gMyName, False)

                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                Call NewError("ReceivePayment", "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: ReceivePayment. Record: " & _tempReceivePayment.TxnID & ". " & gStatusMessage, gMyName, False)
                ' Only a non-zero status reaches this branch, so the database row is left in place
                ' and marked by TxnID.
                SetOperationFieldTxnID(ReceivePayments.TableNameDB, _tempReceivePayment.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            ' An exception skips the counter, progress event and all database changes.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ReceivePayment table. " & ex.Message, gMyName, False)
            Call NewError("ReceivePayment", "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

    Private Sub SendResponseToDatabase(ByVal _receivePaymentList As List(Of ReceivePayment))
        Try
            ' Azure and SQL Server share one routine; any other DbType matches no case, so nothing
            ' is written.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_receivePaymentList)

                Case DatabaseType.Azure
                    SQLServerPopulate(_receivePaymentList)

                Case DatabaseType.SQLServer
                    SQLServerPopulate(_receivePaymentList)

                Case DatabaseType.MySQL
                    MySQLServerPopulate(_receivePaymentList)

                Case DatabaseType.Oracle
                    OraclePopulate(_receivePaymentList)

            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ReceivePayment Response to database. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
