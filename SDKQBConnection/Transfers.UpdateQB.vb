' Pushes pending local changes in the transfer table to QuickBooks. UpdateQB reads the rows
' flagged for update, add and delete into one list in that order. It sends each row through
' ModRecords, AddRecords or DeleteRecords according to its Operation value. Every request and
' reply is kept in gRequestXmlList and gResponseXmlList, paired with the TxnID. With
' gRefreshDatabase set, deleted rows are removed locally and added or modified rows are rewritten
' from the QuickBooks reply; a rejected operation calls SetOperationFieldTxnID on the row's TxnID.
Option Strict Off
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Imports SDKQBConnection.Module_SDKCore

Partial Public Class Transfers
    ''' <summary>
    ''' Returns False only on cancel or on an exception outside the per-record loop. A failing
    ''' record is logged and the loop continues, so True does not mean every record succeeded.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Transfer table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Transfer table.")
            gRecordSent = 0
            ' _requestID advances once per record, deletes included, so rows handled as update,
            ' delete and add get 1, 2 and 3, with 2 unused.
            Dim _requestID As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            Dim _transfer As Transfer
            transferListToUpd = New List(Of Transfer)
            ' Each reader is closed after its rows are copied and before the next one opens; a
            ' Nothing reader simply adds no rows.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If (Not dataReaderObject Is Nothing) Then
                While dataReaderObject.Read()
                    _transfer = New Transfer
                    _transfer.SetDataFromDB(dataReaderObject)
                    transferListToUpd.Add(_transfer)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If (Not dataReaderObject Is Nothing) Then
                While dataReaderObject.Read()
                    _transfer = New Transfer
                    _transfer.SetDataFromDB(dataReaderObject)
                    transferListToUpd.Add(_transfer)
                End While
                dataReaderObject.Close()
            End If
            'Delete records
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If (Not dataReaderObject Is Nothing) Then
                While dataReaderObject.Read()
                    _transfer = New Transfer
                    _transfer.SetDataFromDB(dataReaderObject)
                    transferListToUpd.Add(_transfer)
                End While
                dataReaderObject.Close()
            End If
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' RecordEvent totals come from the table's stored insert, update and delete counts,
            ' not from the list just built.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            For Each _updTransfer As Transfer In transferListToUpd
                Try
                    ' Set per record because the helpers read them: NewError gets gIDKEYUpdating,
                    ' and AddRecords and ModRecords copy gUserData onto the rewritten row.
                    gIDKEYUpdating = _updTransfer.TxnID
                    gUserData = _updTransfer.UserData
                    ' Operation must be exactly "delete", "add" or "update"; any other value sends
                    ' nothing but still uses up a request ID.
                    If _updTransfer.Operation = "delete" Then
                        DeleteRecords(_updTransfer)
                    End If
                    If _updTransfer.Operation = "add" Then
                        AddRecords(_updTransfer, _requestID)
                    End If
                    If _updTransfer.Operation = "update" Then
                        ModRecords(_updTransfer, _requestID)
                    End If
                    _requestID += 1
                Catch f As System.Exception
                    ' The ID also advances on failure, keeping numbering at one per record.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Transfer table. TxnID:" & _updTransfer.TxnID & ". " & f.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", f.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try
                ' Cancel is checked between records; the helpers also check it before building
                ' their request.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The trace is saved only when the loop runs to the end.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch f As System.Exception
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Transfer table. " & f.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", f.Message, "", Nothing)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Deletes one transaction in QuickBooks by TxnID and logs the request and reply whatever the
    ''' outcome, with gResponseQBError appended to the reply. Status "0" counts the delete and, with
    ''' gRefreshDatabase, removes the local row. Any other status records the error and calls
    ''' SetOperationFieldTxnID for the TxnID.
    ''' </summary>
    Private Sub DeleteRecords(_tempTransfer As Transfer)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            Call DeleteTxnRecordFromQB(_tempTransfer.TxnID, TableNameQB)

            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTransfer.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTransfer.TxnID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempTransfer.TxnID, gMyName, False)
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempTransfer.TxnID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempTransfer.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If

            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: Transfer. Record: " & _tempTransfer.TxnID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldTxnID(TableNameDB, _tempTransfer.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
            Return
        Catch f As System.Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Transfer table. TxnID:" & _tempTransfer.TxnID & ". " & f.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", f.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one transfer to QuickBooks. CheckBeforeSend_AddRq must return an empty string before
    ''' any XML is built; otherwise its text is logged as the reply and nothing is sent. The request
    ''' is built as header, body from BuildXml_AddRq, then footer, and sent with NewSendRequest.
    ''' </summary>
    Private Sub AddRecords(_tempTransfer As Transfer, _requestID As Integer)
        Try
            Dim _Error As String
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            _Error = ""
            _Error = _tempTransfer.CheckBeforeSend_AddRq
            If _Error = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq ends the add here, with no request sent
                ' and nothing logged.
                If _tempTransfer.BuildXml_AddRq() <> "" Then
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                ' GetAttributesFromAddRs runs before gResponseQBError and gStatusSeverity are read
                ' below.
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult holds the QuickBooks error text when there is one, otherwise
                ' the severity.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTransfer.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTransfer.TxnID, gResponse))
                ' Success needs a non-empty reply whose severity is anything but "Error".
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The row is written again from the add response, which carries the
                        ' values QuickBooks assigned to the new transaction.
                        transferList = New List(Of Transfer)
                        ' True makes WalkTransferQueryRs read TransferAddRs instead of
                        ' TransferQueryRs.
                        WalkTransferQueryRs(transferList, gResponse, True)
                        ' The transfer is in QuickBooks now; when the reply held no record, the row
                        ' kept under the local TxnID is marked so that it is not added again.
                        If transferList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempTransfer.TxnID)
                        ' WalkTransferRet never sets UserData, so the value read from the database
                        ' is put back before writing. First throws when the reply held no record,
                        ' and the Catch below logs it before the local row is touched.
                        transferList.First.UserData = gUserData
                        ' The local row is deleted only once the reply has given the record back.
                        DeleteTxnRecordFromDB(TableNameDB, _tempTransfer.TxnID, False)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        ' The rewritten row carries the TxnID from the QuickBooks reply, and
                        ' SetOperationFieldTxnID then uses that TxnID rather than the local one.
                        SendResponseToDatabase(transferList)
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, transferList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: Transfer. " & gStatusMessage, gMyName, False)
                    SetOperationFieldTxnID(TableNameDB, _tempTransfer.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A check failure is logged with an empty request and the check text as the reply,
                ' keeping both lists in step.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTransfer.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTransfer.TxnID, _Error))
                glog.LogEntry(gError, "Transfer table. TxnID: " & _tempTransfer.TxnID & ". Error . " & _Error, gMyName, False)
                NewError(TableNameQB, "AddRecords", _Error, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch f As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Transfer table. TxnID:" & _tempTransfer.TxnID & ". " & f.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", f.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Modifies one transfer in QuickBooks. Despite its name, _isErrorCode3200 holds
    ''' CheckBeforeSend_ModRq's text, which must be empty before anything is sent. On success with
    ''' gRefreshDatabase set, the local row is rewritten from the TransferModRs reply.
    ''' </summary>
    Private Sub ModRecords(_tempTransfer As Transfer, _requestID As Integer)
        Dim _Error As String
        Dim _isErrorCode3200 As String
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            _Error = ""
            _isErrorCode3200 = ""
            _isErrorCode3200 = _tempTransfer.CheckBeforeSend_ModRq
            If _isErrorCode3200 = "" Then
                ' While the reply's status code is "3200", the EditSequence is taken from the
                ' TransferRet in that reply and the whole request is rebuilt and resent. Any other
                ' code leaves the loop.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    If _tempTransfer.BuildXml_ModRq() <> "" Then
                        Return
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then Exit Do
                    Dim _tempTransferList As New List(Of Transfer)
                    ' The skipped third argument keeps _AddRs False, so True here selects
                    ' TransferModRs.
                    WalkTransferQueryRs(_tempTransferList, gResponse,, True)
                    _tempTransfer.EditSequence = _tempTransferList.First.EditSequence
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTransfer.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTransfer.TxnID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Unlike AddRecords, gOperationResult becomes "Updated" on success whether or
                    ' not the database is refreshed.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        transferList = New List(Of Transfer)
                        WalkTransferQueryRs(transferList, gResponse,, True)
                        ' First throws if the reply held no TransferRet; the Catch logs it and the
                        ' local row is not rewritten.
                        transferList.First.UserData = gUserData
                        SendResponseToDatabase(transferList)
                        SetOperationFieldTxnID(TableNameDB, transferList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: Transfer. " & gStatusMessage, gMyName, False)
                    SetOperationFieldTxnID(TableNameDB, _tempTransfer.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTransfer.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTransfer.TxnID, _isErrorCode3200))
                glog.LogEntry(gError, "Transfer table. TxnID: " & _tempTransfer.TxnID & ". Error . " & _isErrorCode3200, gMyName, False)
                NewError(TableNameQB, "ModRecords", _isErrorCode3200, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch f As System.Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Transfer table. TxnID:" & _tempTransfer.TxnID & ". " & f.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", f.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
