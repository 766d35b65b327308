' Queries QuickBooks for estimates by modified-date range, transaction-date range, transaction
' date macro or customer entity, and returns them as a list of Estimate objects. Every public
' function takes the same path. It checks the shared connection flag, validates its input, and
' resets the shared estimateList field. It then builds one EstimateQueryRq through the shared
' gXmlBuilder and sends it, which stores the raw reply in gResponse. It calls GetAttributes and
' reads the shared gStatusCode it then checks, and on code "0" hands parsing to
' WalkEstimateQueryRs, which fills estimateList. The shared gCancel flag is polled before the
' request is built and again after the reply arrives.
Imports Enumerations

Partial Public Class Estimates

#Region "DECLARATIONS"
#End Region

#Region "Public Methods"

#Region "Get Functions"

    ''' <summary>
    ''' Returns estimates whose modified date falls in the given range. Any failure (no connection,
    ''' bad range, cancel, empty reply, non-zero status code or an exception) returns a new empty
    ''' list rather than estimateList. The caller can only tell "no matches" from "failed" through
    ''' errorMsg or the raised events. errorMsg is ByRef and is written only on failure paths, so on
    ''' success it keeps whatever the caller passed in.
    ''' </summary>
    Public Function GetEstimateModifiedDateRange(ByVal FromModifiedDate As Date, ByVal ToModifiedDate As Date, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = vbNullString, Optional ByRef errorMsg As String = "") As List(Of Estimate)

        Try
            ' gConnected is shared state set outside this class, so a session must already be open
            ' before any of these functions can reach QuickBooks.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            ' Equal dates are rejected too. From = To = 1 March fails here, so a one-day window
            ' needs ToModifiedDate to be at least one tick later than FromModifiedDate.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Estimate table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Estimate)
            End If

            ' estimateList is a class-level field, not a local. It is replaced here even if a
            ' later step fails, so results from the previous call are discarded as soon as
            ' validation passes.
            estimateList = New List(Of Estimate)
            Dim tempList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            ' This first cancel check runs before any XML is built, so a cancel requested at this
            ' point costs no round trip to QuickBooks.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            'Build XML
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder

                ' NewClear empties the builder before the request is assembled. Without it, text
                ' from an earlier request could end up in this one.
                .NewClear()

                ' Children are written in a fixed order: MaxReturned, the filter aggregate,
                ' PaidStatus, then the two include flags. qbXML validates element order, so new
                ' elements must be slotted into the same sequence.
                .OpenAggregateOnly("EstimateQueryRq", "", "", "")

                ' A MaxReturned of zero or less leaves the element out, so QuickBooks applies no
                ' limit. With 25 the request carries MaxReturned 25; with 0 or -1 it carries
                ' nothing.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                ' Both dates go inside a single ModifiedDateRangeFilter aggregate, which is opened
                ' and closed around them so the pair is sent as one filter.
                .OpenAggregateOnly("ModifiedDateRangeFilter", "", "", "")
                ' The Date is first turned into text with ToString, and QBFormatDate then reshapes
                ' that text into the form placed in the request.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("ModifiedDateRangeFilter")

                ' All writes no PaidStatus element. Any other value is turned into its XML tag
                ' through the gEnum lookup.
                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                ' The include flags are written as "1" only when True. When False the element is
                ' omitted entirely rather than sent with a false value.
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                ' Closing EstimateQueryRq completes the request body; NewSendRequest below sends
                ' what the builder holds and stores the reply in the shared gResponse.
                .EndAggregate("EstimateQueryRq")

                'Send XML request
                gResponse = .NewSendRequest

            End With 'gXmlBuilder
            'END OF gXmlBuilder

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' This second cancel check comes after the reply has arrived, so a cancel here throws
            ' away a response QuickBooks has already produced.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            ' An empty gResponse means the send produced no reply. The message is built from the
            ' shared gError and gStatusMessage, which are assumed to describe why.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

            ' GetAttributes is called with this table's QuickBooks name, and the check below then
            ' reads the shared gStatusCode. Any other query that runs between the send and this
            ' point would overwrite those shared values.
            Call GetAttributes(Me.TableNameQB)
            If gStatusCode = "0" Then

                ' The shared status values are copied into this instance only on success, so after
                ' a failure StatusCode, StatusSeverity and StatusMessage still hold the last
                ' successful call's values.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' WalkEstimateQueryRs parses the stored reply and appends each estimate it finds
                ' to estimateList, which is why that field is returned next.
                WalkEstimateQueryRs(estimateList, "", False, False)

                Return estimateList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

        Catch ex As Exception
            ' Any exception from building, sending or parsing ends up here. The message text goes
            ' both to errorMsg and to ErrorEvent, and the caller gets an empty list instead of the
            ' exception.
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try

    End Function


    ''' <summary>
    ''' Same flow as the modified-date query, but it filters on transaction date through a
    ''' TxnDateRangeFilter. Its failure paths also each return a new empty list, and errorMsg is
    ''' written only when a call fails.
    ''' </summary>
    Public Function GetEstimateTxnDateRange(ByVal FromTxnDate As Date, ByVal ToTxnDate As Date, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = vbNullString, Optional ByRef errorMsg As String = "") As List(Of Estimate)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            ' As with the modified range, equal From and To transaction dates are rejected, so the
            ' window must span more than a single instant.
            If FromTxnDate >= ToTxnDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Estimate table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Estimate)
            End If

            estimateList = New List(Of Estimate)
            Dim tempList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            'Build XML
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder

                .NewClear()

                .OpenAggregateOnly("EstimateQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                ' The transaction dates pass through the same ToString and QBFormatDate path as
                ' the modified dates, so both queries format their dates identically.
                .CreateElement("FromTxnDate", .QBFormatDate(FromTxnDate.ToString))
                .CreateElement("ToTxnDate", .QBFormatDate(ToTxnDate.ToString))
                .EndAggregate("TxnDateRangeFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("EstimateQueryRq")

                'Send XML request
                gResponse = .NewSendRequest

            End With 'gXmlBuilder
            'END OF gXmlBuilder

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

            Call GetAttributes(Me.TableNameQB)
            If gStatusCode = "0" Then

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkEstimateQueryRs(estimateList, "", False, False)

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
    ''' Selects estimates by a named relative period instead of explicit dates, so there is no range
    ''' to validate and the check goes straight from the connection test to building the request.
    ''' </summary>
    Public Function GetEstimateTxnDateMacro(ByVal DateMacro As qbDateMacro, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = vbNullString, Optional ByRef errorMsg As String = "") As List(Of Estimate)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            estimateList = New List(Of Estimate)
            Dim tempList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            'Build XML
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder

                .NewClear()

                .OpenAggregateOnly("EstimateQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                ' The qbDateMacro value is turned into its XML tag through the same gEnum lookup
                ' used for PaidStatus. The macro is sent inside TxnDateRangeFilter, so it applies
                ' to transaction date, not modified date.
                .CreateElement("DateMacro", gEnum.GetQBEnumByEnumType(EnumType.qbDateMacro).GetEnumXMLtagByCode(DateMacro))
                .EndAggregate("TxnDateRangeFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("EstimateQueryRq")

                'Send XML request
                gResponse = .NewSendRequest

            End With 'gXmlBuilder
            'END OF gXmlBuilder

            gXmlBuilder = New XMLBLDR

            ' From here the reply handling matches the other queries: a second cancel check, the
            ' empty-reply check, the status-code check, then parsing into estimateList.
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

            Call GetAttributes(Me.TableNameQB)
            If gStatusCode = "0" Then

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkEstimateQueryRs(estimateList, "", False, False)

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
    ''' Returns estimates for one or more customer entities matched by ListID. A single ListID and a
    ''' list of them can be given together, and all are merged into one EntityFilter. If both are
    ''' Nothing, an empty EntityFilter aggregate is still sent.
    ''' </summary>
    Public Function GetEstimateByEntityListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = vbNullString, Optional ByRef errorMsg As String = "") As List(Of Estimate)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            estimateList = New List(Of Estimate)
            Dim tempList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            ' tmpListIDs collects every ID to send. It starts empty so the loop below still runs
            ' safely when neither argument is supplied.
            Dim tmpListIDs = New List(Of String)

            ' ListIDs is copied into a new List, so the Add of ListID below never changes the
            ' caller's list.
            If Not IsNothing(ListIDs) Then tmpListIDs = New List(Of String)(ListIDs)

            ' The single ListID is appended after the list entries. With ListID "A" and ListIDs
            ' {"B","C"}, the order sent is B, C, A. Duplicates are not removed, so "A" given in
            ' both places is sent twice.
            If Not IsNothing(ListID) Then tmpListIDs.Add(ListID)

            'Build XML
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder

                .NewClear()

                .OpenAggregateOnly("EstimateQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                ' Each collected ID becomes its own ListID child of one EntityFilter aggregate, in
                ' list order. Three IDs produce three ListID elements.
                .OpenAggregateOnly("EntityFilter", "", "", "")
                For Each tmpListID As String In tmpListIDs
                    .CreateElement("ListID", tmpListID)
                Next
                .EndAggregate("EntityFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("EstimateQueryRq")

                'Send XML request
                gResponse = .NewSendRequest

            End With 'gXmlBuilder
            'END OF gXmlBuilder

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

            Call GetAttributes(Me.TableNameQB)
            If gStatusCode = "0" Then

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' Estimates matching any of the sent IDs are parsed into estimateList here, after
                ' the status code has been checked.
                WalkEstimateQueryRs(estimateList, "", False, False)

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
    ''' Mirrors GetEstimateByEntityListIDs but matches entities by FullName. Single and list
    ''' arguments are merged the same way, and an empty EntityFilter is sent when both are Nothing.
    ''' </summary>
    Public Function GetEstimateByEntityFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = vbNullString, Optional ByRef errorMsg As String = "") As List(Of Estimate)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            estimateList = New List(Of Estimate)
            Dim tempList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            Dim tmpFullNames = New List(Of String)

            ' Copying FullNames into a new List keeps the caller's list unchanged when FullName is
            ' appended below.
            If Not IsNothing(FullNames) Then tmpFullNames = New List(Of String)(FullNames)

            ' FullName goes last. FullName "X" with FullNames {"Y"} sends Y then X, and a name
            ' given in both places appears twice.
            If Not IsNothing(FullName) Then tmpFullNames.Add(FullName)

            'Build XML
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder

                .NewClear()

                .OpenAggregateOnly("EstimateQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                ' Each name becomes a FullName child of the single EntityFilter. This function
                ' never writes ListID elements, so IDs and names are not mixed in one request.
                .OpenAggregateOnly("EntityFilter", "", "", "")
                For Each tmpFullName As String In tmpFullNames
                    .CreateElement("FullName", tmpFullName)
                Next
                .EndAggregate("EntityFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("EstimateQueryRq")

                'Send XML request
                gResponse = .NewSendRequest

            End With 'gXmlBuilder
            'END OF gXmlBuilder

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

            Call GetAttributes(Me.TableNameQB)
            If gStatusCode = "0" Then

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' On a zero status code the parsed estimates are collected into the shared
                ' estimateList, the same field every query in this class fills and returns.
                WalkEstimateQueryRs(estimateList, "", False, False)

                Return estimateList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

        Catch ex As Exception
            ' As in the other queries, an exception returns an empty list instead of propagating,
            ' so callers must rely on errorMsg or ErrorEvent to notice it.
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try

    End Function

#End Region

#End Region ' PUBLIC METHODS

End Class
