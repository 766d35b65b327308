' Queries QuickBooks for ARRefundCreditCard records and returns them as a list, selected by
' modified-date range, transaction-date range, date macro, or entity ListIDs or FullNames. Every
' method follows one sequence: check gConnected, reset aRRefundCreditCardList, honor gCancel,
' build an ARRefundCreditCardQueryRq in a fresh XMLBLDR held in gXmlBuilder, send it into
' gResponse, check gCancel again, call GetAttributes on TableNameQB, and on status code "0" fill
' the list with WalkARRefundCreditCardQueryRs. The connection, cancel flag, builder, response and
' status values are shared globals that each call overwrites. Each failure path returns a new
' empty list, sets errorMsg and raises ErrorEvent, while a cancel raises CancelEvent and leaves
' errorMsg alone.
Option Strict Off
Option Explicit On

Imports Enumerations

Partial Public Class ARRefundCreditCards

#Region "GetQueries"

    ''' <summary>
    ''' Returns refunds whose modification time falls in the given range. On success the result is
    ''' the same list object stored in aRRefundCreditCardList, and a later call assigns a new list
    ''' to that field, so a list already handed out is not refilled. On success errorMsg is never
    ''' assigned, so a message from an earlier call survives unless the caller clears it.
    ''' </summary>
    Public Function GetARRefundCreditCardModifiedDateRange(ByVal FromModifiedDate As DateTime, ByVal ToModifiedDate As DateTime, _
            Optional ByVal IncludeLineItems As Boolean = False, _
            Optional ByVal MaxReturned As Integer = 0, _
            Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)

        Try

            Dim tempEntityList As List(Of String)

            ' Checked before any request is built, so with no connection nothing is sent and the
            ' caller gets an empty list, not Nothing.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If

            ' Equal dates also fail: with From and To set to the same instant, the call returns an
            ' empty list with errorMsg set, so To must be later than From by at least one tick.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of ARRefundCreditCard)
            End If

            ' The field is replaced before the request, so a failed or cancelled call leaves it
            ' empty instead of holding the previous query's records.
            Me.aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            tempEntityList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            ' This first cancel check runs before the builder is touched, so a cancel already set
            ' stops the call with no request sent.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            ' Elements are written in call order, so the request holds MaxReturned, then the
            ' filter aggregate, then IncludeLineItems; moving a call moves its element.
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")
                ' A value of 0 (the default) or below omits the element, so no limit is sent; 25
                ' writes a MaxReturned element of 25.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("ModifiedDateRangeFilter", "", "", "")

                ' QBFormatDate receives the text from DateTime.ToString, which follows the current
                ' culture, not the DateTime value itself.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("ModifiedDateRangeFilter")
                ' With the default False the element is left out entirely rather than sent as "0".
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate("ARRefundCreditCardQueryRq")

                ' The return value becomes the shared gResponse that the checks below read, and an
                ' empty string is treated as a failed send.
                gResponse = .NewSendRequest()
            End With

            ' The global builder is replaced after sending, so the finished request is not left in
            ' gXmlBuilder for the next query.
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' Because of this second check, a cancel set while the request was in flight discards
            ' a response that was already received.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            ' The message is built from gError and gStatusMessage in the same format as the
            ' non-zero status branch below.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            ' GetAttributes runs before gStatusCode is read, so the status test below sees
            ' whatever it records for this response.
            GetAttributes(TableNameQB)

            ' Only the exact string "0" counts as success, and only this branch copies the public
            ' StatusCode, StatusSeverity and StatusMessage, so after a failure they still hold the
            ' previous successful call's values.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The walk fills the list passed to it, which is the same field returned on the
                ' next line.
                WalkARRefundCreditCardQueryRs(Me.aRRefundCreditCardList, "", False)
                Return Me.aRRefundCreditCardList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

        Catch ex As Exception
            ' An exception from building, sending or walking ends here, and the caller gets an
            ' empty list with errorMsg set instead of the exception.
            errorMsg = "ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same flow as the modified-date query but filters on transaction date; only the
    ''' filter aggregate and its two element names differ.
    ''' </summary>
    Public Function GetARRefundCreditCardTxnDateRange(ByVal FromTxnDate As DateTime, ByVal ToTxnDate As DateTime, _
            Optional ByVal IncludeLineItems As Boolean = False, _
            Optional ByVal MaxReturned As Integer = 0, _
            Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)

        Try

            Dim tempEntityList As List(Of String)

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If

            ' The same strict rule applies: FromTxnDate must be earlier than ToTxnDate, so equal
            ' dates are rejected.
            If FromTxnDate >= ToTxnDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of ARRefundCreditCard)
            End If

            Me.aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            tempEntityList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")

                ' As in the modified-date query, both dates pass through ToString before
                ' QBFormatDate, so the text sent depends on the current culture.
                .CreateElement("FromTxnDate", .QBFormatDate(FromTxnDate.ToString))
                .CreateElement("ToTxnDate", .QBFormatDate(ToTxnDate.ToString))
                .EndAggregate("TxnDateRangeFilter")
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate("ARRefundCreditCardQueryRq")

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkARRefundCreditCardQueryRs(Me.aRRefundCreditCardList, "", False)
                Return Me.aRRefundCreditCardList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

        Catch ex As Exception
            errorMsg = "ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try

    End Function

    ''' <summary>
    ''' Selects refunds by a named date period instead of explicit dates, so there is no From/To
    ''' check. The macro goes inside the same TxnDateRangeFilter aggregate that the explicit-date
    ''' query uses.
    ''' </summary>
    Public Function GetARRefundCreditCardTxnDateMacro(ByVal DateMacro As qbDateMacro, _
            Optional ByVal IncludeLineItems As Boolean = False, _
            Optional ByVal MaxReturned As Integer = 0, _
            Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)

        Try
            Dim tempEntityList As List(Of String)

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If

            Me.aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            tempEntityList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                ' The enum code is turned into its XML tag through the qbDateMacro table in gEnum;
                ' no range check is made here, so an undefined code depends on that lookup.
                .CreateElement("DateMacro", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbDateMacro).GetEnumXMLtagByCode(DateMacro))
                .EndAggregate("TxnDateRangeFilter")
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate("ARRefundCreditCardQueryRq")

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkARRefundCreditCardQueryRs(Me.aRRefundCreditCardList, "", False)
                Return Me.aRRefundCreditCardList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

        Catch ex As Exception
            errorMsg = "ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try

    End Function

#End Region    'GetQueries

#Region "GetByEntity"

    ''' <summary>
    ''' Returns refunds for the entities named by ListID. All IDs go into one EntityFilter, so a
    ''' single request covers the whole list.
    ''' </summary>
    Public Function GetARRefundCreditCardByEntityListIDs(ByVal ListIDs As List(Of String), _
            Optional ByVal IncludeLineItems As Boolean = False, _
            Optional ByVal MaxReturned As Integer = 0, _
            Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)

        Try

            Dim tempEntityList As List(Of String)

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If

            Me.aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            tempEntityList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' An empty list still writes an empty EntityFilter. A list that is Nothing throws
                ' at this loop, and the Catch turns that into an empty result with errorMsg set.
                ' IDs are written as given, duplicates included.
                For Each ListID As String In ListIDs
                    .CreateElement("ListID", ListID)
                Next
                .EndAggregate("EntityFilter")
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate("ARRefundCreditCardQueryRq")

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkARRefundCreditCardQueryRs(Me.aRRefundCreditCardList, "", False)
                Return Me.aRRefundCreditCardList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

        Catch ex As Exception
            errorMsg = "ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try

    End Function

    ''' <summary>
    ''' Works like the ListID query, but each entity is identified by FullName, written unchanged
    ''' and in list order.
    ''' </summary>
    Public Function GetARRefundCreditCardByEntityFullNames(ByVal FullNames As List(Of String), _
        Optional ByVal IncludeLineItems As Boolean = False, _
        Optional ByVal MaxReturned As Integer = 0, _
        Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)

        Try

            Dim tempEntityList As List(Of String)

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If

            Me.aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            tempEntityList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' As with ListIDs, an empty list sends an empty EntityFilter, and Nothing throws
                ' into the Catch, which returns an empty list with errorMsg set.
                For Each FullName As String In FullNames
                    .CreateElement("FullName", FullName)
                Next
                .EndAggregate("EntityFilter")
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate("ARRefundCreditCardQueryRq")

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkARRefundCreditCardQueryRs(Me.aRRefundCreditCardList, "", False)
                Return Me.aRRefundCreditCardList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

        Catch ex As Exception
            ' As in the other queries, any exception becomes an empty list together with errorMsg
            ' and ErrorEvent, so callers must check errorMsg to tell a failure from a query that
            ' matched nothing.
            errorMsg = "ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try

    End Function

#End Region 'GetByEntity

End Class
