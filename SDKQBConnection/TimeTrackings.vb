' Reads time-tracking transactions from QuickBooks by building qbXML query requests and parsing
' the replies into TimeTracking objects. Every public query follows the same path: check the
' global connection, check the global cancel flag, build the request in the shared gXmlBuilder,
' and send it into gResponse. It then checks cancel again, reads the status attributes and walks
' the response into timeTrackingList. State passes through module-level globals such as
' gConnected, gCancel, gResponse, gStatusCode, gError and gStatusMessage, so one query must finish
' before the next begins. A failure is reported three ways at once: through the ByRef errorMsg,
' through ErrorEvent, and as a -1 or empty-list return.
Imports Enumerations

Partial Public Class TimeTrackings

    ''' <summary>
    ''' Each query resets this to a new list and returns it directly on success, so the caller holds
    ''' the same instance as this field until the next query replaces it.
    ''' </summary>
    Public timeTrackingList As New List(Of TimeTracking)
    Public timeTrackingListToUpd As New List(Of TimeTracking)
    Public Errors As New List(Of ErrorClass)
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""
    ''' <summary>
    ''' Passed to GetAttributes and GetRecordCountAttributes when the response status and count are
    ''' read for this table.
    ''' </summary>
    Public Const TableNameQB As String = "TimeTracking"
    Public Const TableNameDB As String = "timetracking"
    Public Const EnumTableName As qbTableName = qbTableName.TimeTracking
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = False
    Private mRecordCount As Integer = 0
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler
    ''' <summary>
    ''' This list is separate from the public Errors field; ClearErrorList and GetErrorList work
    ''' only on this one.
    ''' </summary>
    Private errorList As New List(Of ErrorClass)
    'XML packets
    Private mResponseQueue As New Queue(Of String)
    'parsed objects
    Private mTimeTrackingParsedQueue As New Queue(Of List(Of TimeTracking))

    Public Sub ClearErrorList()
        ' Assigns a new list instead of clearing the old one, so a list a caller already got from
        ' GetErrorList keeps its entries.
        errorList = New List(Of ErrorClass)
    End Sub

    Public ReadOnly Property GetErrorList As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of matching records, or -1 on no connection, cancel, empty response, an
    ''' unparsable count or an exception; the request always sends a MaxReturned of 2147483647.
    ''' </summary>
    Public Function GetTimeTrackingRecordCount(Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("TimeTracking table: Error: No QuickBooks connection was found")
                Return -1
            End If

            timeTrackingList = New List(Of TimeTracking)
            Dim errors As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                ' The MetaDataOnly request asks QuickBooks for the count without the record
                ' bodies, which is why GetRecordCountAttributes is used below instead of
                ' GetAttributes.
                .OpenAggregateOnly("TimeTrackingQueryRq", "MetaDataOnly", "Start", "")

                .CreateElement("MaxReturned", "2147483647")
                .EndAggregate("TimeTrackingQueryRq")
                gResponse = .NewSendRequest()
            End With

            ' Replaces the shared builder once the request has been sent, so the next request does
            ' not start from this one's state.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel raised while the request was in flight discards the response that came
            ' back.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            ' An empty response means the send failed, and the details are taken from the globals
            ' gError and gStatusMessage.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If

            GetRecordCountAttributes(TableNameQB)

            ' TryParse also stores the count in gtotalRecord; for example, gRetCount "42" sets
            ' gtotalRecord to 42 and returns 42, while "" or "abc" returns -1.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                Return Integer.Parse(gRetCount)
            Else
                Return -1
            End If

        Catch ex As Exception
            errorMsg = "TimeTracking table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("TimeTracking table. ErrorExceptionMessage: " + ex.Message)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Returns every time-tracking record, capped only when MaxReturned is above zero; a value of 0
    ''' or less leaves the MaxReturned element out of the request.
    ''' </summary>
    Public Function GetAllTimeTracking(Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of TimeTracking)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("TimeTracking table: Error: No QuickBooks connection was found")
                Return New List(Of TimeTracking)
            End If

            timeTrackingList = New List(Of TimeTracking)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TimeTrackingQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If
                .EndAggregate("TimeTrackingQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

            GetAttributes(TableNameQB)

            ' Status fields are copied to this instance only when the status is "0"; on a failure
            ' they keep the values from the previous call.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' Fills timeTrackingList from the response that was just read, and that list is
                ' what the caller receives.
                WalkTimeTrackingQueryRs(timeTrackingList, "", False, False)
                Return timeTrackingList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

        Catch ex As Exception
            errorMsg = "TimeTracking table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("TimeTracking table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of TimeTracking)
        End Try
    End Function

    ''' <summary>
    ''' TxnID and TxnIDs are merged into one request, and either of them may be Nothing.
    ''' </summary>
    Public Function GetTimeTrackingByTxnIDs(ByVal TxnID As String, Optional ByVal TxnIDs As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of TimeTracking)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("TimeTracking table: Error: No QuickBooks connection was found")
                Return New List(Of TimeTracking)
            End If

            timeTrackingList = New List(Of TimeTracking)
            Dim errors As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            Dim lTxnIDs As New List(Of String)
            If Not IsNothing(TxnIDs) Then
                ' Copies TxnIDs so that adding TxnID below does not change the caller's list; for
                ' example, TxnIDs {"A","B"} with TxnID "C" sends three TxnID elements in the order
                ' A, B, C, and a TxnID already in TxnIDs is sent twice.
                lTxnIDs = New List(Of String)(TxnIDs)
            End If
            If Not IsNothing(TxnID) Then
                lTxnIDs.Add(TxnID)
            End If


            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TimeTrackingQueryRq", "", "", "")
                ' With both inputs Nothing, no TxnID element is written and the request carries no
                ' ID filter.
                For Each item As String In lTxnIDs
                    .CreateElement("TxnID", item)
                Next
                ' MaxReturned comes after the TxnID elements inside the query aggregate.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If
                .EndAggregate("TimeTrackingQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkTimeTrackingQueryRs(timeTrackingList, "", False, False)
                Return timeTrackingList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

        Catch ex As Exception
            errorMsg = "TimeTracking table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("TimeTracking table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of TimeTracking)
        End Try
    End Function


    ''' <summary>
    ''' Returns the records whose modified time falls in the given range, with an empty list on any
    ''' failure.
    ''' </summary>
    Public Function GetTimeTrackingModifiedDateRange(ByVal FromModifiedDate As DateTime, ByVal ToModifiedDate As DateTime, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of TimeTracking)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("TimeTracking table: Error: No QuickBooks connection was found")
                Return New List(Of TimeTracking)
            End If

            ' Equal dates are rejected too, so the range must be non-empty; for example, a From
            ' and To of the same instant return an empty list.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("TimeTracking table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of TimeTracking)
            End If
            timeTrackingList = New List(Of TimeTracking)
            Dim errors As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TimeTrackingQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If
                ' The date filter is its own aggregate nested inside the query, and it is closed
                ' before the query aggregate is closed.
                .OpenAggregateOnly("ModifiedDateRangeFilter", "", "", "")

                ' Each date goes through DateTime.ToString, which follows the current culture,
                ' before QBFormatDate converts it to the request's format.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))

                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))

                .EndAggregate("ModifiedDateRangeFilter")
                .EndAggregate("TimeTrackingQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

            GetAttributes(TableNameQB)

            ' This success path matches the other queries, so any change to status handling or to
            ' the walk must be made in all three list-returning methods.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkTimeTrackingQueryRs(timeTrackingList, "", False, False)
                Return timeTrackingList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If


        Catch ex As Exception
            errorMsg = "TimeTracking table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("TimeTracking table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of TimeTracking)
        End Try
    End Function

End Class
