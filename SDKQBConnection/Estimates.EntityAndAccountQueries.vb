' Queries QuickBooks for estimates that match an entity or account filter and returns them as a
' list of Estimate objects. Each method builds an EstimateQueryRq qbXML request in the shared
' gXmlBuilder and sends it, which stores the reply in gResponse. It then checks the reply and
' hands it to GetAttributes and WalkEstimateQueryRs, which fill estimateList. Each call relies on
' shared state: gConnected, gCancel, gResponse, gError, gStatusCode, gStatusSeverity and
' gStatusMessage. Every failure or cancel path returns a new empty list instead of throwing, so
' callers must check errorMsg or the ErrorEvent and CancelEvent events to tell an empty result
' from a failure.
Imports Enumerations
Partial Public Class Estimates

#Region "Public Methods"

    ''' <summary>
    ''' Returns estimates whose entity filter is a single ListIDWithChildren, which in qbXML matches
    ''' the named entity and its descendants. Optional arguments only add elements when they differ
    ''' from their defaults. errorMsg is passed ByRef and is written only on a failure path.
    ''' </summary>
    Public Function GetEstimateByEntityListIDWithChildren(ListIDWithChildren As String, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Estimate)
        Try
            ' Checked first, so no request is built or sent without an open session; the caller
            ' receives an empty list plus both errorMsg and an ErrorEvent.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If
            ' The field is replaced on every call, so results from a previous query never carry
            ' over, and a list returned earlier is not touched by this call.
            estimateList = New List(Of Estimate)
            Dim itemList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancel is polled once before sending and once after; a cancel only raises
            ' CancelEvent and returns an empty list, leaving errorMsg unchanged.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            ' A new builder is created and then cleared, so the request starts with no elements
            ' left from earlier calls.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                ' qbXML validates child element order against its schema, so MaxReturned, the
                ' filter, PaidStatus, IncludeLineItems and IncludeLinkedTxns must stay in this
                ' sequence.
                .OpenAggregateOnly("EstimateQueryRq", "", "", "")
                ' Only a positive value is written; 0 (the default) or a negative number such as
                ' -5 leaves the element out, while 25 produces <MaxReturned>25</MaxReturned>.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If
                .OpenAggregateOnly("EntityFilter", "", "", "")
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("EntityFilter")
                ' The default All writes no PaidStatus element; any other value is turned into its
                ' qbXML tag text through the gEnum lookup for the qbPaidStatus type.
                If Not PaidStatus = qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                ' Both include flags are written as "1" only when True; False omits the element
                ' instead of sending a zero value.
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If
                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("EstimateQueryRq")
                ' The reply goes into the global gResponse rather than a local variable, so the
                ' checks below read shared state that the next query will overwrite.
                gResponse = .NewSendRequest()
            End With

            ' The shared builder is replaced right after sending, so it no longer holds this
            ' request once the method continues.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' This second check runs after the request has already gone out, so a cancel here
            ' throws the reply away without parsing it.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            ' An empty reply is treated as a send failure, and the message is put together from
            ' gError and gStatusMessage.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

            ' gStatusCode is tested right after this call, so GetAttributes must run on the reply
            ' before the status check.
            GetAttributes(TableNameQB)
            ' This is a string comparison with "0"; any other code goes to the error branch. The
            ' status values are copied to the instance only on success.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                ' The list passed in is the same estimateList field that is returned on the next
                ' line, so the caller receives whatever WalkEstimateQueryRs put into it.
                WalkEstimateQueryRs(Me.estimateList, "", False, False)
                Return estimateList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

        Catch ex As Exception
            ' Any exception thrown while building, sending or parsing ends up here as errorMsg
            ' plus an ErrorEvent, so it never reaches the caller.
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as the ListIDWithChildren query above, but the entity and its descendants
    ''' are chosen by full name.
    ''' </summary>
    Public Function GetEstimateByEntityFullNameWithChildren(FullNameWithChildren As String, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Estimate)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If
            estimateList = New List(Of Estimate)
            Dim itemList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("EstimateQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' The full name is sent exactly as given, with no trimming or null check.
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("EntityFilter")
                If Not PaidStatus = qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If
                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("EstimateQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkEstimateQueryRs(Me.estimateList, "", False, False)
                Return estimateList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

        Catch ex As Exception
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try
    End Function

    ''' <summary>
    ''' Returns estimates whose account matches any of several ListIDs, given as one ListID, an
    ''' optional list, or both combined.
    ''' </summary>
    Public Function GetEstimateByAccountListIDs(ListID As String, Optional ListIDs As List(Of String) = Nothing, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Estimate)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If
            estimateList = New List(Of Estimate)
            Dim itemList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            ' The IDs are copied into a new list, so adding ListID never changes the caller's
            ' ListIDs list.
            Dim ListIDs2 As New List(Of String)
            If Not IsNothing(ListIDs) Then ListIDs2 = New List(Of String)(ListIDs)
            ' ListID is added after the list entries and duplicates are kept: ListIDs {"A","B"}
            ' with ListID "C" sends A, B, C in that order. If both arguments are Nothing, the
            ' AccountFilter has no ListID elements.
            If Not IsNothing(ListID) Then ListIDs2.Add(ListID)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("EstimateQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If
                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' One ListID element is written per entry, in list order, inside a single
                ' AccountFilter.
                For Each id As String In ListIDs2
                    .CreateElement("ListID", id)
                Next
                .EndAggregate("AccountFilter")
                If Not PaidStatus = qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If
                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("EstimateQueryRq")
                gResponse = .NewSendRequest()
            End With

            ' From here on the flow is the same as in the entity queries: reset the builder, check
            ' for a cancel, reject an empty reply, then check the status and parse.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                ' On success the returned list is the estimateList field; it is replaced by a new
                ' list when the next query starts.
                WalkEstimateQueryRs(Me.estimateList, "", False, False)
                Return estimateList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

        Catch ex As Exception
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try
    End Function
    ''' <summary>
    ''' Returns estimates whose account matches any of several full names, combined from FullName
    ''' and FullNames in the same way as the ListID version.
    ''' </summary>
    Public Function GetEstimateByAccountFullNames(FullName As String, Optional FullNames As List(Of String) = Nothing, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Estimate)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If
            estimateList = New List(Of Estimate)
            Dim itemList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            Dim FullNames2 As New List(Of String)
            ' The copy keeps the caller's FullNames list unchanged when FullName is added to it.
            If Not IsNothing(FullNames) Then FullNames2 = New List(Of String)(FullNames)
            ' FullName goes last: FullNames {"Sales"} with FullName "Income" sends Sales then
            ' Income. A FullName of Nothing is skipped, but an empty string is still sent as an
            ' element.
            If Not IsNothing(FullName) Then FullNames2.Add(FullName)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("EstimateQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If
                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' One FullName element is written per name inside a single AccountFilter.
                For Each name As String In FullNames2
                    .CreateElement("FullName", name)
                Next
                .EndAggregate("AccountFilter")
                If Not PaidStatus = qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If
                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("EstimateQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkEstimateQueryRs(Me.estimateList, "", False, False)
                Return estimateList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

        Catch ex As Exception
            ' Exceptions are reported with the same message format in every method here, so
            ' callers can treat all these queries alike.
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try
    End Function
    ''' <summary>
    ''' Returns estimates for one account and its descendants, selected by ListIDWithChildren inside
    ''' an AccountFilter rather than an EntityFilter.
    ''' </summary>
    Public Function GetEstimateByAccountListIDWithChildren(ListIDWithChildren As String, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Estimate)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If
            estimateList = New List(Of Estimate)
            Dim itemList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("EstimateQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If
                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' Only one ListIDWithChildren value is accepted here, unlike the ListID query,
                ' which takes a list.
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("AccountFilter")
                If Not PaidStatus = qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If
                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("EstimateQueryRq")
                gResponse = .NewSendRequest()
            End With
            ' The builder is reset before the cancel check, so even a cancelled call leaves a new,
            ' empty builder behind.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                ' The extra arguments "", False and False are the same in every query here, so all
                ' filters parse their replies the same way.
                WalkEstimateQueryRs(Me.estimateList, "", False, False)
                Return estimateList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

        Catch ex As Exception
            ' As in the other methods, any exception becomes an empty list plus errorMsg and an
            ' ErrorEvent.
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try
    End Function

#End Region

End Class
