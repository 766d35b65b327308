' Builds QuickBooks EstimateQueryRq requests that filter estimates by account full name, by
' reference-number match or by reference-number range, sends them through the shared XML builder,
' and turns a successful reply into a list of Estimate objects; it also deletes an estimate by
' transaction ID. Every method works through shared state: gConnected, gCancel, gXmlBuilder,
' gResponse, gError, gStatusCode, gStatusMessage and the class field estimateList. Each query runs
' in the same order: check the connection, reset estimateList, check for cancel, build and send,
' replace the builder, check for cancel again, check the reply, call GetAttributes, then
' WalkEstimateQueryRs. Failures caught inside the Try set errorMsg, raise ErrorEvent and return an
' empty list or False.
Imports Enumerations

Partial Public Class Estimates

#Region "EstimateQuery"

    ''' <summary>
    ''' On success the returned list is the class field estimateList itself. A later query assigns a
    ''' new list to that field, so the list a caller already holds is not cleared by it.
    ''' </summary>
    Public Function GetEstimateByAccountFullNameWithChildren(FullNameWithChildren As String,
                                                             Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False,
                                                             Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0,
                                                             Optional ByRef errorMsg As String = "") As List(Of Estimate)

        Try
            Dim responselist As New List(Of String)

            ' The connection is checked before the builder is touched, so nothing is sent when
            ' there is no session.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: " & "No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            ' The field is replaced on every call so that estimates from an earlier query are not
            ' mixed into this result before WalkEstimateQueryRs fills it.
            estimateList = New List(Of Estimate)
            responselist = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancel is checked before the request is built and again after it returns. Either
            ' check gives an empty list, and a cancel seen after sending throws away whatever
            ' reply came back.
            If gCancel = True Then
                RaiseEvent CancelEvent() : Return New List(Of Estimate)
            End If

            ' A new builder is created and cleared so that no elements left from an earlier
            ' request end up in this one.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("EstimateQueryRq", "", "", "")

                ' Zero or a negative value leaves MaxReturned out, so no limit is sent. For
                ' example, 25 writes the element with 25, and the default 0 writes nothing.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                'group: AccountFilter

                .OpenAggregateOnly("AccountFilter", "", "", "")

                ' The name goes inside AccountFilter, which is this query's only filter group.
                .CreateElement("FullNameWithChildren", FullNameWithChildren)

                .EndAggregate("AccountFilter")

                'group: AccountFilter

                If PaidStatus <> qbPaidStatus.All Then
                    ' PaidStatus.All leaves the element out. Any other code is turned into its XML
                    ' tag through the qbPaidStatus table in gEnum, so a code missing from that
                    ' table fails here and lands in the Catch.
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                    '?  "All"
                    '?  "PaidOnly"
                    '?  "NotPaidOnly"

                End If

                'Get line items
                If IncludeLineItems = True Then
                    ' A True flag is sent as "1". False leaves the element out rather than sending
                    ' "0".
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                ' Elements are written in a fixed order: MaxReturned, the filter group,
                ' PaidStatus, IncludeLineItems, IncludeLinkedTxns. qbXML checks element order, so
                ' reordering these calls can get the request rejected.
                .EndAggregate("EstimateQueryRq")

                ' The reply text is kept in the shared gResponse, which GetAttributes and
                ' WalkEstimateQueryRs read afterwards.
                gResponse = .NewSendRequest
            End With

            ' The builder is replaced after sending so that the next caller starts from an empty
            ' one.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent() : Return New List(Of Estimate)
            End If

            ' An empty reply is treated as a failed send. The message is built from gError and
            ' gStatusMessage, whatever the send left in them.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

            'Start of XML cleanup and processing

            GetAttributes(TableNameQB)

            ' Only status "0" copies the status values into the class's StatusCode, StatusSeverity
            ' and StatusMessage. On failure those properties keep the values from the previous
            ' call.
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

            ' After an exception, control leaves the Catch and reaches the final Return, so the
            ' caller gets an empty list and not the partly filled estimateList.
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)

        End Try

        Return New List(Of Estimate)

    End Function

    ''' <summary>
    ''' Follows the same path as the account query, but builds a RefNumberFilter from the match
    ''' criterion and the reference number.
    ''' </summary>
    Public Function GetEstimateByRefNumberMatch(
        RefNumber As String,
        MatchCriterion As qbMatchCriterion,
        Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False,
        Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0,
        Optional ByRef errorMsg As String = "") As List(Of Estimate)

        Try
            Dim responselist As New List(Of String)

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: " & "No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            estimateList = New List(Of Estimate)
            responselist = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent() : Return New List(Of Estimate)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("EstimateQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                'group: RefNumberFilter

                .OpenAggregateOnly("RefNumberFilter", "", "", "")

                ' The criterion code is turned into its XML tag through the qbMatchCriterion
                ' table, and it must come before RefNumber inside the filter.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                'Exact
                'Starting From

                .CreateElement("RefNumber", RefNumber)

                .EndAggregate("RefNumberFilter")

                'group: RefNumberFilter

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                    '?  "All"
                    '?  "PaidOnly"
                    '?  "NotPaidOnly"

                End If

                'Get line items
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("EstimateQueryRq")

                gResponse = .NewSendRequest
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent() : Return New List(Of Estimate)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

            'Start of XML cleanup and processing

            GetAttributes(TableNameQB)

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

        End Try

        Return New List(Of Estimate)

    End Function

    ''' <summary>
    ''' Follows the same path as the other queries, with a RefNumberRangeFilter that holds both
    ''' bounds.
    ''' </summary>
    Public Function GetEstimateByRefNumberRange(FromRefNumber As String, ToRefNumber As String,
                                         Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False,
                                         Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0,
                                         Optional ByRef errorMsg As String = "") As List(Of Estimate)

        Try
            Dim responselist As New List(Of String)

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: " & "No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            estimateList = New List(Of Estimate)
            responselist = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent() : Return New List(Of Estimate)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("EstimateQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                'group: RefNumberRangeFilter

                .OpenAggregateOnly("RefNumberRangeFilter", "", "", "")


                ' Both bounds are written every time, even when one of them is an empty string. No
                ' check is made that the From value sorts before the To value.
                .CreateElement("FromRefNumber", FromRefNumber)
                .CreateElement("ToRefNumber", ToRefNumber)

                .EndAggregate("RefNumberRangeFilter")

                'group: RefNumberRangeFilter


                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                    '?  "All"
                    '?  "PaidOnly"
                    '?  "NotPaidOnly"

                End If

                'Get line items
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("EstimateQueryRq")

                gResponse = .NewSendRequest
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent() : Return New List(Of Estimate)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

            'Start of XML cleanup and processing

            GetAttributes(TableNameQB)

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

        End Try

        Return New List(Of Estimate)

    End Function

#End Region

#Region "EstimateDelete"

    ''' <summary>
    ''' Returns True only when DeleteTxnRecordFromQB leaves no error text and gStatusCode is "0".
    ''' Every other outcome sets errorMsg, raises ErrorEvent and returns False.
    ''' </summary>
    Public Function DeleteEstimateFromQuickBooksByTxnID(TxnID As String,
                                                       Optional ByRef errorMsg As String = "") As Boolean
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: " & "No QuickBooks connection was found")
                Return False
            End If

            ' gError is cleared before the call so that text left by an earlier operation is not
            ' read as this delete's failure. gResponseQBError is not cleared here, so the check on
            ' it relies on DeleteTxnRecordFromQB setting it.
            gError = ""

            DeleteTxnRecordFromQB(TxnID, TableNameQB)

            ' The checks run in a fixed order: the send error first, then the error reported in
            ' the QuickBooks reply, then the status code.
            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gStatusCode = "0" Then
                ' On success the TxnID is reported through StatusEvent rather than through
                ' errorMsg.
                RaiseEvent StatusEvent("Record deleted.TxnID: " & TxnID)
                Return True
            End If

            ' This point is reached when neither error string is set but the status code is not
            ' "0".
            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
            Return False

        Catch ex As Exception
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try

    End Function

#End Region

End Class
