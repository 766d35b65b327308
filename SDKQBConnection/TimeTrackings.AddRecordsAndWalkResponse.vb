' Pushes TimeTracking transactions from the database to QuickBooks and turns QuickBooks replies
' back into TimeTracking objects. The delete, add and modify routines each handle one record in
' the same way. Each checks the shared cancel flag, builds and sends a request through
' gXmlBuilder, reads the shared status globals, and logs the request and response keyed by TxnID.
' On success it can also refresh the database row. For that refresh, the reply text goes to
' WalkTimeTrackingQueryRs, which picks the Add, Mod or Query response element and hands each
' TimeTrackingRet node to WalkTimeTrackingRet to build an object. All of them share module-level
' state such as gResponse, gStatusCode, gStatusSeverity, the counters and timeTrackingList, and
' each call overwrites it, so a reply must be used before the next request is sent.
Imports System.Xml
Imports EDI.Constant
Imports Enumerations

Partial Public Class TimeTrackings
#Region "Definitions"

    ''' <summary>
    ''' Signature for the cancel notice; the routines below raise CancelEvent with no arguments as
    ''' soon as they see gCancel set, before any request is built.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(_Message As String)
    ''' <summary>
    ''' Progress signature: the running count of records done by one kind of operation, then its
    ''' expected total, e.g. 3 and 10 after the third successful add when gRecordAddCount is 10.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Free-text status; each routine raises one on entry and another describing the outcome.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(_Status As String)


#End Region

#Region "QuickBooks >>>> Database"

#End Region

#Region "Database >>>> QuickBooks"
    ''' <summary>
    ''' Deletes one transaction in QuickBooks by TxnID and, when gRefreshDatabase is set, the
    ''' matching database row too. Success is judged only by gStatusCode being "0", read right after
    ''' DeleteTxnRecordFromQB, so it relies on that call leaving the global set for this request.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempTimeTracking As TimeTracking)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            ' Cancelling here returns before anything is sent, so no request/response pair is
            ' recorded for this record.
            If gCancel Then RaiseEvent CancelEvent() : Exit Sub

            DeleteTxnRecordFromQB(_tempTimeTracking.TxnID, TableNameQB)
            ' Requests and responses are logged as pairs keyed by TxnID; for deletes the reply
            ' text and any QuickBooks error text are joined into one response entry.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTimeTracking.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTimeTracking.TxnID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempTimeTracking.TxnID, gMyName)

                'Check if we need to delete on the database
                If gRefreshDatabase Then
                    ' Runs only after QuickBooks reported success, so a failed remote delete never
                    ' removes the local row.
                    DeleteTxnRecordFromDB(TableNameDB, _tempTimeTracking.TxnID, False)

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempTimeTracking.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If

            Else
                ' Every failure branch here calls NewError with the table, the routine name, the
                ' message and gIDKEYUpdating.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: TimeTracking. Record: " & _tempTimeTracking.TxnID & ". " & gStatusMessage, gMyName)
                ' On failure the row stays in the database and SetOperationFieldTxnID is called on
                ' it, as in the failed add and modify branches.
                SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            ' The exception is logged and recorded, then the method returns normally.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. TimeTracking table. TxnID:" & _tempTimeTracking.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one locally created transaction to QuickBooks, with _requestID placed in the request
    ''' header. Only a record whose CheckBeforeSend_AddRq returns an empty string is turned into
    ''' XML, sent and parsed.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempTimeTracking As TimeTracking, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' Cancel is checked once per record, before validation or any request is built.
            If gCancel Then RaiseEvent CancelEvent() : Exit Sub

            Dim sError As String = ""

            sError = _tempTimeTracking.CheckBeforeSend_AddRq()

            If sError = "" Then

                'Creating XML
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' Header, body and footer go into the shared builder in this order. A non-empty
                ' return from BuildXml_AddRq ends the method at once, with no request sent,
                ' nothing logged and no pair recorded.
                If _tempTimeTracking.BuildXml_AddRq <> "" Then Exit Sub
                BuildXmlTableFooterAddRq(TableNameQB)

                'Receiving Response
                gResponse = gXmlBuilder.NewSendRequest

                'Parsing AddResponse
                GetAttributesFromAddRs(TableNameQB)

                'Checking for errors
                If gResponseQBError <> "" Then
                    ' gOperationResult holds the QuickBooks error text when there is any, else the
                    ' severity string; the refresh path below replaces it with "Added".
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTimeTracking.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTimeTracking.TxnID, gResponse))

                ' Any severity other than the exact string "Error" counts as success, as long as a
                ' reply came back.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    'Check if we need to refresh the database
                    If gRefreshDatabase Then

                        ' timeTrackingList is a class-level field and is replaced on each call, so
                        ' rows from an earlier record are not inserted again. The True argument
                        ' makes the walker read the TimeTrackingAddRs element of the reply.
                        timeTrackingList = New List(Of TimeTracking)
                        WalkTimeTrackingQueryRs(timeTrackingList, gResponse, True)
                        ' The entry is in QuickBooks now; when the reply held no record, the row
                        ' kept under the local TxnID is marked so that it is not added again.
                        If timeTrackingList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)

                        ' The reply carries no UserData, so it is copied in to survive the
                        ' refresh. Only the first entry gets it, because one record is sent per
                        ' request. First throws when the reply held no record, and the Catch
                        ' below logs it before the local row is touched.
                        timeTrackingList.First.UserData = gUserData

                        'now delete the dummy record on the database
                        DeleteTxnRecordFromDB(TableNameDB, _tempTimeTracking.TxnID, False)

                        ' By this point the local row stored under the temporary TxnID is gone;
                        ' the rows parsed from the reply are inserted next.
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        'Insert new record
                        SendResponseToDatabase(timeTrackingList)

                        ' The operation field is then set on the TxnID read from the reply, not
                        ' the local one, since the local row was deleted above.
                        gOperationResult = "Added"

                        SetOperationFieldTxnID(TableNameDB, timeTrackingList.First.TxnID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' With refresh off, the database keeps its local row unchanged even though
                        ' QuickBooks now holds the entry.
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If

                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: TimeTracking. " & gStatusMessage, gMyName)
                    ' A failed add leaves the local row under its own TxnID and marks it there.
                    SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' A record that fails local validation still gets a pair, an empty request and the
                ' validation message as response, so every attempted record appears in both lists.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTimeTracking.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTimeTracking.TxnID, sError))

                glog.LogEntry(gError, "TimeTracking table. TxnID: " & _tempTimeTracking.TxnID & ". Error . " & sError, gMyName)
                NewError(TableNameQB, "AddRecords", sError, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' This also catches First on an empty reply list after the row was marked at the
            ' refresh step.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. TimeTracking table. TxnID:" & _tempTimeTracking.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends an update for one existing transaction and resends it while QuickBooks answers with
    ''' status code 3200. Each resend copies the EditSequence from the reply and rebuilds the whole
    ''' request. The loop ends only on another status code, an early exit from the XML builder, or
    ''' an exception.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempTimeTracking As TimeTracking, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            ' As in AddRecords, cancel is checked once before validation.
            If gCancel Then RaiseEvent CancelEvent() : Exit Sub

            Dim sWarning As String = ""

            Dim sError As String = ""

            ' Validation is done by the record itself; an empty string means it may be sent.
            sError = _tempTimeTracking.CheckBeforeSend_ModRq()

            If sError = "" Then

                Do
                    'Creating XML
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A non-empty return from BuildXml_ModRq leaves the method with nothing sent,
                    ' logged or recorded, on the first pass or on any resend.
                    If _tempTimeTracking.BuildXml_ModRq <> "" Then Exit Sub
                    BuildXmlTableFooterModRq(TableNameQB)

                    'Receiving Response
                    gResponse = gXmlBuilder.NewSendRequest

                    'Parsing modresponse
                    GetAttributesFromModRs(TableNameQB)
                    'Checking for errors
                    If gStatusCode <> "3200" Then Exit Do

                    'Recreating record with the new EditSequence and sending it again
                    Dim timeTrackingListUpdated As List(Of TimeTracking) = New List(Of TimeTracking)

                    ' The fourth argument selects the TimeTrackingModRs element. The EditSequence
                    ' from the reply is then put on the outgoing object, so the next pass sends
                    ' the value QuickBooks returned. If the reply held no TimeTrackingRet, First
                    ' throws and the Catch ends the update.
                    WalkTimeTrackingQueryRs(timeTrackingListUpdated, gResponse, , True)

                    _tempTimeTracking.EditSequence = timeTrackingListUpdated.First.EditSequence
                Loop

                'Checking for errors
                If gResponseQBError <> "" Then
                    ' Same rule as in AddRecords: QuickBooks error text wins over the severity
                    ' string.
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTimeTracking.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTimeTracking.TxnID, gResponse))

                ' Same success test as AddRecords; gOperationResult becomes "Updated" whether or
                ' not the database is refreshed.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    'Check if we need to refresh the database
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        timeTrackingList = New List(Of TimeTracking)
                        ' Unlike the add path, no local row is deleted before
                        ' SendResponseToDatabase; UserData is copied from gUserData and the
                        ' operation field is set on the TxnID read from the reply.
                        WalkTimeTrackingQueryRs(timeTrackingList, gResponse, , True)
                        timeTrackingList.First.UserData = gUserData
                        SendResponseToDatabase(timeTrackingList)
                        SetOperationFieldTxnID(TableNameDB, timeTrackingList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: TimeTracking. " & gStatusMessage, gMyName)
                    ' A failed update leaves the database row as it was and marks it under its
                    ' TxnID.
                    SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Validation failures are paired like in AddRecords: empty request, validation
                ' message as response.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTimeTracking.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTimeTracking.TxnID, sError))

                glog.LogEntry(gError, "TimeTracking table. TxnID: " & _tempTimeTracking.TxnID & ". Error . " & sError, gMyName)
                NewError(TableNameQB, "ModRecords", sError, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Logged and recorded, then the method returns normally.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. TimeTracking table. TxnID:" & _tempTimeTracking.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region
#Region "Walkers"
    ''' <summary>
    ''' Parses a reply and appends one TimeTracking per TimeTrackingRet to the caller's list. An
    ''' empty _Response falls back to the shared gResponse. _AddRs wins over _ModRs, and with
    ''' neither set the TimeTrackingQueryRs element is used.
    ''' </summary>
    Private Sub WalkTimeTrackingQueryRs(ByRef _timeTrackingList As List(Of TimeTracking), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            ' A cancel here returns silently without raising CancelEvent and leaves the list
            ' unchanged.
            If gCancel Then Exit Sub
            Dim xmlDoc As New XmlDocument

            'Load the response...if there's no response, the method was called just to update the database
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            Dim myNodeList As XmlNodeList

            If _AddRs Then
                myNodeList = xmlDoc.GetElementsByTagName("TimeTrackingAddRs")
            ElseIf _ModRs Then
                myNodeList = xmlDoc.GetElementsByTagName("TimeTrackingModRs")
            Else
                myNodeList = xmlDoc.GetElementsByTagName("TimeTrackingQueryRs")
            End If

            If myNodeList.Count > 0 Then

                ' Only the first matching response element is kept, in the shared gResponseNode.
                ' The negative-code check that follows reads gStatusCode as set by an earlier
                ' status parse, not from this element. A non-numeric code throws into the Catch.
                gResponseNode = myNodeList.Item(0)


                'Stop if the status code is negative
                If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub

                ' The leading // makes the XPath search start at the document root, so every
                ' TimeTrackingRet in the loaded reply is collected, not only those under
                ' gResponseNode.
                Dim NodeList As XmlNodeList = gResponseNode.SelectNodes("//TimeTrackingRet")

                Dim myINT As Integer
                ' Checking gCancel per node lets a long query stop part way; records already
                ' walked stay in the list.
                For myINT = 0 To NodeList.Count - 1
                    If gCancel Then Exit Sub
                    Dim node As XmlNode = NodeList.Item(myINT)
                    WalkTimeTrackingRet(node, _timeTrackingList)
                Next
            End If

        Catch ex As Exception
            ' Parse errors, including malformed XML in LoadXml, are logged with an empty key and
            ' swallowed, so the caller gets a list that may be empty or partly filled.
            glog.LogEntry(gError, "Error Parsing TimeTracking Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkTimeTrackingQueryRs", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds one TimeTracking from a TimeTrackingRet node and appends it to the given list. Each
    ''' field comes from a child element of the same name, and reference elements are split into
    ''' their ListID and FullName children.
    ''' </summary>
    Private Sub WalkTimeTrackingRet(ByVal TimeTrackingRet As Xml.XmlNode, ByVal _timeTrackingList As List(Of TimeTracking))
        Try
            If gCancel Then Exit Sub
            ' A missing node adds nothing to the list.
            If TimeTrackingRet Is Nothing Then Exit Sub

            Dim tempTimeTracking As New TimeTracking

            With tempTimeTracking
                ' If something isn't filled in within the XML data, the rule is, 
                ' don't touch that field, leave it with whatever default value
                ' you normally put in there when you create a new object.

                '1 Get TxnID
                If TimeTrackingRet.SelectSingleNode("./TxnID") Is Nothing Then
                Else
                    ' The paths start with ./ so only direct children of this TimeTrackingRet are
                    ' read; values are taken as InnerText.
                    .TxnID = TimeTrackingRet.SelectSingleNode("./TxnID").InnerText
                End If

                '2 Get TimeCreated
                If TimeTrackingRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                Else
                    .TimeCreated = TimeTrackingRet.SelectSingleNode("./TimeCreated").InnerText
                End If

                '3 Get TimeModified
                If TimeTrackingRet.SelectSingleNode("./TimeModified") Is Nothing Then
                Else
                    .TimeModified = TimeTrackingRet.SelectSingleNode("./TimeModified").InnerText
                End If

                '4 Get EditSequence
                If TimeTrackingRet.SelectSingleNode("./EditSequence") Is Nothing Then
                Else
                    .EditSequence = TimeTrackingRet.SelectSingleNode("./EditSequence").InnerText
                End If

                '5 Get TxnNumber
                If TimeTrackingRet.SelectSingleNode("./TxnNumber") Is Nothing Then
                Else
                    .TxnNumber = TimeTrackingRet.SelectSingleNode("./TxnNumber").InnerText
                End If

                '6 Get TxnDate
                If TimeTrackingRet.SelectSingleNode("./TxnDate") Is Nothing Then
                Else
                    .TxnDate = TimeTrackingRet.SelectSingleNode("./TxnDate").InnerText
                End If

                '7 Get EntityRef value
                If TimeTrackingRet.SelectSingleNode("./EntityRef") Is Nothing Then
                Else
                    '7,1 Get EntityRef_ListID value
                    If TimeTrackingRet.SelectSingleNode("./EntityRef/ListID") Is Nothing Then
                    Else
                        ' ListID and FullName are read independently, so a reference with only one
                        ' of them fills just that property.
                        .EntityRef_ListID = TimeTrackingRet.SelectSingleNode("./EntityRef/ListID").InnerText
                    End If

                    '7,2 Get EntityRef_FullName value
                    If TimeTrackingRet.SelectSingleNode("./EntityRef/FullName") Is Nothing Then
                    Else
                        .EntityRef_FullName = TimeTrackingRet.SelectSingleNode("./EntityRef/FullName").InnerText
                    End If

                End If

                '8 Get CustomerRef value
                If TimeTrackingRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                Else
                    '8,1 Get CustomerRef_ListID value
                    If TimeTrackingRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
                    Else
                        .CustomerRef_ListID = TimeTrackingRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    End If

                    '8,2 Get CustomerRef_FullName value
                    If TimeTrackingRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
                    Else
                        .CustomerRef_FullName = TimeTrackingRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                    End If

                End If

                '9 Get ItemServiceRef value
                If TimeTrackingRet.SelectSingleNode("./ItemServiceRef") Is Nothing Then
                Else
                    '9,1 Get ItemServiceRef_ListID value
                    If TimeTrackingRet.SelectSingleNode("./ItemServiceRef/ListID") Is Nothing Then
                    Else
                        .ItemServiceRef_ListID = TimeTrackingRet.SelectSingleNode("./ItemServiceRef/ListID").InnerText
                    End If

                    '9,2 Get ItemServiceRef_FullName value
                    If TimeTrackingRet.SelectSingleNode("./ItemServiceRef/FullName") Is Nothing Then
                    Else
                        .ItemServiceRef_FullName = TimeTrackingRet.SelectSingleNode("./ItemServiceRef/FullName").InnerText
                    End If

                End If

                '10 Get Rate
                If TimeTrackingRet.SelectSingleNode("./Rate") Is Nothing Then
                Else
                    .Rate = TimeTrackingRet.SelectSingleNode("./Rate").InnerText
                End If

                '11 Get Duration
                If TimeTrackingRet.SelectSingleNode("./Duration") Is Nothing Then
                Else
                    .Duration = TimeTrackingRet.SelectSingleNode("./Duration").InnerText
                End If

                '12 Get ClassRef value
                If TimeTrackingRet.SelectSingleNode("./ClassRef") Is Nothing Then
                Else
                    '12,1 Get ClassRef_ListID value
                    If TimeTrackingRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                    Else
                        .ClassRef_ListID = TimeTrackingRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    End If

                    '12,2 Get ClassRef_FullName value
                    If TimeTrackingRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                    Else
                        .ClassRef_FullName = TimeTrackingRet.SelectSingleNode("./ClassRef/FullName").InnerText
                    End If

                End If

                '13 Get PayrollItemWageRef value
                If TimeTrackingRet.SelectSingleNode("./PayrollItemWageRef") Is Nothing Then
                Else
                    '13,1 Get PayrollItemWageRef_ListID value
                    If TimeTrackingRet.SelectSingleNode("./PayrollItemWageRef/ListID") Is Nothing Then
                    Else
                        .PayrollItemWageRef_ListID = TimeTrackingRet.SelectSingleNode("./PayrollItemWageRef/ListID").InnerText
                    End If

                    '13,2 Get PayrollItemWageRef_FullName value
                    If TimeTrackingRet.SelectSingleNode("./PayrollItemWageRef/FullName") Is Nothing Then
                    Else
                        .PayrollItemWageRef_FullName = TimeTrackingRet.SelectSingleNode("./PayrollItemWageRef/FullName").InnerText
                    End If

                End If

                '14 Get Notes
                If TimeTrackingRet.SelectSingleNode("./Notes") Is Nothing Then
                Else
                    .Notes = TimeTrackingRet.SelectSingleNode("./Notes").InnerText
                    ' On MySql only, Notes longer than 999 characters are cut to their first 999,
                    ' e.g. 1,200 characters become 999; other database types keep the full text.
                    If gDatabaseSchema.DbType = DatabaseType.MySql Then
                        If .Notes.Length > 999 Then .Notes = .Notes.Substring(0, 999)
                    End If
                End If

                '15 Get IsBillable
                If TimeTrackingRet.SelectSingleNode("./IsBillable") Is Nothing Then
                Else
                    .IsBillable = TimeTrackingRet.SelectSingleNode("./IsBillable").InnerText
                End If

                '16 Get IsBilled
                If TimeTrackingRet.SelectSingleNode("./IsBilled") Is Nothing Then
                Else
                    .IsBilled = TimeTrackingRet.SelectSingleNode("./IsBilled").InnerText
                End If

                '17 Get BillableStatus
                If TimeTrackingRet.SelectSingleNode("./BillableStatus") Is Nothing Then
                Else
                    .BillableStatus = TimeTrackingRet.SelectSingleNode("./BillableStatus").InnerText
                End If

                '18 Get ExternalGUID
                If TimeTrackingRet.SelectSingleNode("./ExternalGUID") Is Nothing Then
                Else
                    .ExternalGUID = TimeTrackingRet.SelectSingleNode("./ExternalGUID").InnerText
                End If

            End With
            ' The object is appended only when every read above succeeded; an exception skips this
            ' record, while the caller's loop goes on to the next node.
            _timeTrackingList.Add(tempTimeTracking)
        Catch ex As Exception
            ' Logged under gAppName, while the other routines here use gMyName.
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkTimeTrackingRet", ex.Message, "")
        End Try

    End Sub
#End Region
End Class
