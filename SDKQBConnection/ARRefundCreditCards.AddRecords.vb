Imports Enumerations

Partial Public Class ARRefundCreditCards


#Region "SDK Connection to QB"
    '****************************************************************************
    ' ARRefundCreditCard CONST
    '****************************************************************************


#End Region

#Region "Private Methods"
    '****************************************************************************
    ' ARRefundCreditCard Add
    ' 
    '****************************************************************************
    Private Sub AddRecords(_tempARRefundCreditCard As ARRefundCreditCard, _requestID As Integer)
        Dim retError As String
        Dim eventArgs As String
        Dim ZeroRecordsAffected As Boolean

        ' Exceptions are logged and recorded but not rethrown, so the caller can go on to the next
        ' record.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            'Exit if user clicks cancel
            If gCancel Then
                ' Cancel is checked before anything is built, so a cancelled record leaves no
                ' request, response or error.
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            retError = ""
            retError = _tempARRefundCreditCard.CheckBeforeSend_AddRq()
            If retError = "" Then
                'This table supports AddRq
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                eventArgs = _tempARRefundCreditCard.BuildXml_AddRq 'errors beeing trapped in routine

                ' A non-empty result skips the send, and no request or response is stored for this
                ' record.
                If eventArgs = "" Then

                    BuildXmlTableFooterAddRq(TableNameQB)

                    'Send the Request to QuickBooks to Add the Record
                    gResponse = gXmlBuilder.NewSendRequest

                    'According to the response
                    GetAttributesFromAddRs(TableNameQB)

                    'Get error or status message
                    If gResponseQBError <> "" Then
                        'if there is an error then report it as the operation result
                        gOperationResult = gResponseQBError
                    Else
                        'if no error then pick the status severity
                        gOperationResult = gStatusSeverity
                    End If

                    ' 01/19/2017
                    ' Adding Xml to save to a file if the user chooses to
                    gRequestXmlList.Add(Tuple.Create(_tempARRefundCreditCard.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempARRefundCreditCard.TxnID, gResponse))

                    ' Both parts must hold; an empty reply counts as a failure even when the
                    ' severity is not "Error".
                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        '****************************************************************************************
                        ' Record added to QuickBooks
                        '****************************************************************************************
                        gRecordAdded += 1
                        'call the function from the calling form to update progress
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        'if you dont refresh the database none of this will occur
                        If gRefreshDatabase Then
                            'Refresh Record in database
                            'create a new object list to hold the updated database record
                            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
                            'walk The XML response string and save it in aRRefundCreditCardList
                            WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, gResponse, True)
                            ' The refund is in QuickBooks now; when the reply held no record, the row
                            ' kept under the local TxnID is marked so that it is not added again.
                            If aRRefundCreditCardList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempARRefundCreditCard.TxnID)

                            ' First throws if the reply yields no refund record; the outer Catch
                            ' then logs it, and the local rows are kept.
                            aRRefundCreditCardList.First.UserData = gUserData
                            DeleteTxnRecordFromDB(TableNameDB, _tempARRefundCreditCard.TxnID, ZeroRecordsAffected)

                            'delete child records from appliedtotxnret
                            DeleteChildRecordFromDB("appliedtotxnret", _tempARRefundCreditCard.TxnID)

                            'delete child records from linkedtxn
                            For Each _linkedTxn In _tempARRefundCreditCard.appliedToTxnRetList
                                ' Linked rows are keyed by the applied-to TxnIDs of the record
                                ' read from the database, not of the reply.
                                DeleteChildRecordFromDB("linkedtxnret", _linkedTxn.TxnID)
                            Next

                            ' Parent and child rows are deleted before the reply is written back,
                            ' so the refresh does not leave duplicate rows.
                            RaiseEvent StatusEvent("Record deleted on the database...")
                            'Save newly added record in database
                            SendResponseToDatabase(aRRefundCreditCardList)

                            ' Overwrites the result taken from the reply, so a refreshed record is
                            ' reported as added.
                            gOperationResult = "Added"
                            'If the data does not have TxnID then add. OPeration Result will be blank
                            SetOperationFieldTxnID(TableNameDB, aRRefundCreditCardList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' This warning is logged once for every record added while refresh is
                            ' off.
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If 'if refresh 

                    Else
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error adding record. Table: ARRefundCreditCard. " & gStatusMessage, gMyName, False)
                        'Set operation on the database to Error
                        SetOperationFieldTxnID(TableNameDB, _tempARRefundCreditCard.TxnID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If

                End If

            Else
                'error while parsing data

                'new error
                gRequestXmlList.Add(Tuple.Create(_tempARRefundCreditCard.TxnID, ""))
                ' The check error goes in the response list, so each TxnID still gets both
                ' entries.
                gResponseXmlList.Add(Tuple.Create(_tempARRefundCreditCard.TxnID, retError))

                'log error
                glog.LogEntry(gError, "ARRefundCreditCard table. TxnID: " & _tempARRefundCreditCard.TxnID & ". Error . " & retError, gMyName, False)
                'add error table to global error dictionary
                NewError(TableNameQB, "AddRecords", retError, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ARRefundCreditCard table. TxnID:" & _tempARRefundCreditCard.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

    '****************************************************************************
    ' ARRefundCreditCard Send Record to Database
    ' 
    '****************************************************************************
    Private Sub SendResponseToDatabase(_aRRefundCreditCardtList As List(Of ARRefundCreditCard))
        Try

            ' SQL Server and Azure share one writer; any other DbType writes nothing and
            ' raises no error.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_aRRefundCreditCardtList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_aRRefundCreditCardtList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_aRRefundCreditCardtList)
                Case DatabaseType.MySql
                    MySQLServerPopulate(_aRRefundCreditCardtList)
                Case DatabaseType.Oracle
                    OraclePopulate(_aRRefundCreditCardtList)
            End Select
        Catch ex As Exception
            ' Write failures are logged and added to the error list.
            glog.LogEntry(gError, "Error Sending ARRefundCreditCard Response to database. " _
                                                                    & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region
End Class
