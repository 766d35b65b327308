' Runs ItemPaymentQueryRq queries against QuickBooks and returns the payments found as a List(Of
' ItemPayment), filtered by modification date range, name, name range, class ListIDs, class full
' names or a class ListID with children. Every method follows the same sequence: check gConnected,
' reset the shared itemPaymentList and check gCancel. It then builds the request with a new
' XMLBLDR, sends it and checks gCancel again, and finally checks the response and status before
' WalkItemPaymentQueryRs is handed itemPaymentList. The methods read and write shared state
' (gXmlBuilder, gResponse, gStatusCode, gError, gStatusMessage, itemPaymentList, StatusCode,
' StatusSeverity, StatusMessage), so two calls must not run at the same time. Every failure
' returns a new empty list and reports the reason through errorMsg and ErrorEvent, except
' cancellation, which raises only CancelEvent.
Imports Enumerations

Partial Public Class ItemPayments

#Region "Get Routines"

    ''' <summary>
    ''' Returns payments whose modification time falls between the two bounds. errorMsg is assigned
    ''' only on failure paths, so after a successful call it still holds whatever the caller passed
    ''' in.
    ''' </summary>
    Public Function GetItemPaymentsByDateRange(ByVal FromModifiedDate As Date, ByVal ToModifiedDate As Date, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemPayment)
        Try
            ' Without a connection nothing is sent. The empty list returned here looks the same as
            ' a query that found nothing, so errorMsg or ErrorEvent is the only sign of failure.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return New List(Of ItemPayment)
            End If

            ' Equal bounds are rejected as well as reversed ones: passing the same Date for both
            ' parameters fails here, so the range must have some width to reach QuickBooks.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("ItemPayment table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of ItemPayment)
            End If

            ' A new list object is made for each call, so a list returned by an earlier call is
            ' neither cleared nor refilled by this one. On success, the caller receives this same
            ' object.
            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' This is the first cancel point. A cancel seen here stops the method before any
            ' request is built, and CancelEvent is raised without setting errorMsg.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemPaymentQueryRq", "", "", "")
                ' A MaxReturned of 0 or less leaves the element out, so the request carries no
                ' MaxReturned limit.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                ' Each Date is first turned into text with ToString and then passed to
                ' QBFormatDate, whose result becomes the element's text.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemPaymentQueryRq")
                ' The text returned by NewSendRequest is kept in the shared gResponse for the
                ' checks that follow.
                gResponse = .NewSendRequest
            End With
            ' The shared builder is replaced after sending, so the request just built is not left
            ' in gXmlBuilder for later callers.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' This is the second cancel point. A cancel set while the request was out discards the
            ' response, even a successful one, and the result is an empty list.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            ' An empty response is treated as a failed send. The message is built from gError and
            ' gStatusMessage as they stand at this point.
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
                Return New List(Of ItemPayment)
            End If
            ' This is called on the received response before gStatusCode is tested below.
            GetAttributes(TableNameQB)

            ' Only status code "0" counts as success, and any other code goes to the error path
            ' with an empty list. StatusCode, StatusSeverity and StatusMessage are updated only on
            ' this branch, so after a failure they still show the last successful call.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' WalkItemPaymentQueryRs is handed itemPaymentList, and that same list object is
                ' what the method returns next.
                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                Return itemPaymentList
            End If

            ' This is reached when a response came back but its status code was not "0".
            errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
            RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
            Return New List(Of ItemPayment)
        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemPayment)
        End Try
    End Function

    ''' <summary>
    ''' Matches payments by Name using the given MatchCriterion inside a NameFilter. Unlike the date
    ''' query, only the connection is checked before sending.
    ''' </summary>
    Public Function GetItemPaymentByName(ByVal Name As String, ByVal MatchCriterion As qbMatchCriterion, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemPayment)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return New List(Of ItemPayment)
            End If

            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemPaymentQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("NameFilter", "", "", "")
                ' The enum value is passed as its integer code to the qbMatchCriterion lookup, and
                ' the tag text returned is what goes into the request, so the enum's numeric codes
                ' must agree with that lookup table.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbMatchCriterion).GetEnumXMLtagByCode(CInt(MatchCriterion)))
                ' Name is placed in the request unchanged, with no check for empty text.
                .CreateElement("Name", Name)
                .EndAggregate("NameFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemPaymentQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
                Return New List(Of ItemPayment)
            End If
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                Return itemPaymentList
            End If

            errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
            RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
            Return New List(Of ItemPayment)
        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemPayment)
        End Try
    End Function

    ''' <summary>
    ''' Queries by a name range. Either bound may be an empty string, in which case its element is
    ''' left out of NameRangeFilter.
    ''' </summary>
    Public Function GetItemPaymentByNameRange(ByVal FromName As String, ByVal ToName As String, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemPayment)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return New List(Of ItemPayment)
            End If

            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemPaymentQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("NameRangeFilter", "", "", "")
                ' With FromName "A" and ToName "", only FromName is sent. With both empty,
                ' NameRangeFilter is written with no child elements.
                If FromName <> "" Then .CreateElement("FromName", FromName)
                If ToName <> "" Then .CreateElement("ToName", ToName)
                .EndAggregate("NameRangeFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemPaymentQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
                Return New List(Of ItemPayment)
            End If
            GetAttributes(TableNameQB)

            ' This uses the same success rule as the other queries: only code "0" fills and
            ' returns the list.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                Return itemPaymentList
            End If

            errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
            RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
            Return New List(Of ItemPayment)
        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemPayment)
        End Try
    End Function

    ''' <summary>
    ''' Sends a ClassFilter holding one ListID element per entry, with the entries of ListIDs first
    ''' and then ListID.
    ''' </summary>
    Public Function GetItemPaymentByClassListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemPayment)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return New List(Of ItemPayment)
            End If

            itemPaymentList = New List(Of ItemPayment)

            Dim enumeratedReturnedListID As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            Dim myParameterList As New List(Of String)
            ' When ListIDs is supplied, it is copied. The Add below appends ListID to the copy, so
            ' the caller's own list object is left unchanged.
            If Not IsNothing(ListIDs) Then myParameterList = New List(Of String)(ListIDs)
            ' ListID is appended after the copied entries. An empty string is not Nothing, so ""
            ' is still added and sent. Duplicates are not removed, so ListIDs {"A","B"} with
            ' ListID "A" sends A, B, A.
            If Not IsNothing(ListID) Then myParameterList.Add(ListID)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemPaymentQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' If both arguments are Nothing, the loop writes nothing and ClassFilter is sent
                ' with no ListID elements.
                For Each item As String In myParameterList
                    .CreateElement("ListID", item)
                Next
                .EndAggregate("ClassFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemPaymentQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
                Return New List(Of ItemPayment)
            End If
            GetAttributes(TableNameQB)

            ' On success, the class status fields mirror the g-prefixed status values from this
            ' response before the list is filled.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                Return itemPaymentList
            End If

            errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
            RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
            Return New List(Of ItemPayment)
        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemPayment)
        End Try
    End Function

    ''' <summary>
    ''' This works like the ListID variant above, but each entry becomes a FullName element inside
    ''' ClassFilter.
    ''' </summary>
    Public Function GetItemPaymentByClassFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemPayment)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return New List(Of ItemPayment)
            End If

            itemPaymentList = New List(Of ItemPayment)

            Dim enumeratedReturnedListID As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            Dim myParameterList As New List(Of String)
            ' FullNames is copied, so adding FullName below does not change the caller's list.
            If Not IsNothing(FullNames) Then myParameterList = New List(Of String)(FullNames)
            ' FullName goes last, so FullNames {"X"} with FullName "Y" sends X then Y. Passing
            ' Nothing for both sends an empty ClassFilter.
            If Not IsNothing(FullName) Then myParameterList.Add(FullName)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemPaymentQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' Entries are written in list order with no trimming or removal of duplicates.
                For Each item As String In myParameterList
                    .CreateElement("FullName", item)
                Next
                .EndAggregate("ClassFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemPaymentQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
                Return New List(Of ItemPayment)
            End If
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                Return itemPaymentList
            End If

            errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
            RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
            Return New List(Of ItemPayment)
        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemPayment)
        End Try
    End Function

    ''' <summary>
    ''' Filters by a single class ListID through a ListIDWithChildren element. Unlike the two class
    ''' methods above, it does not accept a list of values.
    ''' </summary>
    Public Function GetItemPaymentByClassListIDWithChildren(ByVal ListIDWithChildren As String, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemPayment)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return New List(Of ItemPayment)
            End If

            itemPaymentList = New List(Of ItemPayment)

            Dim enumeratedReturnedListID As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemPaymentQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' The value is written without any check, whether it is empty or Nothing.
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("ClassFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemPaymentQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemPayment)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
                Return New List(Of ItemPayment)
            End If
            GetAttributes(TableNameQB)

            ' A nonzero code skips the walk entirely, so itemPaymentList stays as the empty list
            ' created at the start of this call.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                Return itemPaymentList
            End If

            errorMsg = "Error: " + gError + ". " + "StatusMessage: " + gStatusMessage
            RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". " + "StatusMessage: " + gStatusMessage)
            Return New List(Of ItemPayment)
        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemPayment)
        End Try
    End Function

#End Region

End Class
