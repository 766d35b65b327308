' Sales orders are read from QuickBooks by five query functions, each filtering one query request
' on a different field: modified-date range, transaction-date range, transaction date macro, or
' customer entity by ListID or by full name. Each function runs the same sequence. It checks the
' connection flag and cancellation, builds the qbXML request in the shared gXmlBuilder, and sends
' it into gResponse. It then checks cancellation again, reads the response status and walks the
' response into the salesOrderList field. The builder, response, status and cancel values are
' shared g-prefixed state, so two calls running at once would write over each other's request and
' result. Every failure or cancellation returns a new empty list, puts the reason in errorMsg and
' raises ErrorEvent or CancelEvent.
Imports SDKQBConnection.Enumerations
Partial Public Class SalesOrders

#Region "DeclarationsQB"

#End Region

#Region "FunctionsQB"
    ''' <summary>
    ''' Returns the sales orders modified between FromModifiedDate and ToModifiedDate, optionally
    ''' narrowed by paid status and a count limit. On success the result is the salesOrderList field
    ''' itself, filled by WalkSalesOrderQueryRs. Every other path returns a new empty list, so an
    ''' empty result alone does not separate "no matches" from an error; check errorMsg or
    ''' ErrorEvent. errorMsg is written only on failure paths and keeps the caller's value on
    ''' success.
    ''' </summary>
    Public Function GetSalesOrderModifiedDateRange(FromModifiedDate As Date, ToModifiedDate As Date, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)
        Try
            ' Checked before anything else, so no builder, response or list state is touched when
            ' there is no connection.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            ' Equal bounds are rejected as well as reversed ones. From and To set to the same
            ' instant fail here, so the From value must be strictly earlier than To.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of SalesOrder)
            End If

            ' salesOrderList is replaced, not cleared, so a list returned by an earlier call keeps
            ' its orders. From here on, the field belongs to this query.
            salesOrderList = New List(Of SalesOrder)
            Dim lookupList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is checked before the request is built. gCancel is only read here and
            ' not reset, so a set flag also stops the next call at this point.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            ' A new builder followed by NewClear keeps elements from any earlier request out of
            ' this one.
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                ' Elements are written in a fixed sequence: MaxReturned, the filter, PaidStatus, then
                ' the Include flags. qbXML checks request element order against its schema,
                ' so keep this order when adding elements.
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                ' For an Integer, Nothing is 0, so the limit is written only for positive values.
                ' MaxReturned = 50 writes a MaxReturned element of 50, while the default 0 or any
                ' negative value writes no MaxReturned element at all.
                If MaxReturned > Nothing Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("ModifiedDateRangeFilter", "", "", "")
                ' The Date is first turned into text with ToString, and QBFormatDate produces the
                ' value actually written into the request.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("ModifiedDateRangeFilter")

                ' All is the default and sends no paid-status element. Any other value is mapped
                ' to its qbXML tag through the qbPaidStatus table held by gEnum.
                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                ' The Include flags are written as 1 only when True. False omits the element
                ' instead of sending 0.
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate(TableNameQB & "QueryRq")
                ' The response text lands in the shared gResponse. An empty string there is
                ' treated below as a failed send.
                gResponse = .NewSendRequest()
            End With

            ' The builder is replaced right after sending, so the shared gXmlBuilder no longer
            ' holds this request when the next query starts.
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel raised while the request was out discards the answer. The call returns an
            ' empty list even though a response arrived.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            ' An empty response means the send did not produce a result, and the message is built
            ' from gError and gStatusMessage.
            If (gResponse = "") Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            ' The status checked next is read only after GetAttributes has run with this table's
            ' name on the new response.
            GetAttributes(TableNameQB)
            ' Status code "0" is the only success case. The instance StatusCode, StatusSeverity
            ' and StatusMessage are copied only here, so after a failed query they still hold the
            ' values from the last successful one.
            If (gStatusCode = "0") Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' WalkSalesOrderQueryRs adds the parsed orders to salesOrderList, the same list
                ' returned on the next line.
                WalkSalesOrderQueryRs(salesOrderList, "", False, False)

                Return salesOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

        Catch ex As Exception
            ' Any exception from building, sending or walking ends here. Orders already added to
            ' salesOrderList are not returned; the caller gets a new empty list.
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same sequence as GetSalesOrderModifiedDateRange, but filters on transaction date
    ''' through TxnDateRangeFilter with FromTxnDate and ToTxnDate.
    ''' </summary>
    Public Function GetSalesOrderTxnDateRange(FromTxnDate As Date, ToTxnDate As Date, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            ' As in the modified-date query, equal dates fail. FromTxnDate equal to ToTxnDate
            ' returns an empty list before any request is built.
            If FromTxnDate >= ToTxnDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of SalesOrder)
            End If

            salesOrderList = New List(Of SalesOrder)
            Dim lookupList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                ' Only a positive MaxReturned writes a limit; the default 0 leaves the element
                ' out.
                If MaxReturned > Nothing Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                .CreateElement("FromTxnDate", .QBFormatDate(FromTxnDate.ToString))
                .CreateElement("ToTxnDate", .QBFormatDate(ToTxnDate.ToString))
                .EndAggregate("TxnDateRangeFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate(TableNameQB & "QueryRq")
                ' The request goes out only after both aggregates are closed; the response
                ' replaces whatever gResponse held from the previous query.
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel set during the send still discards the response here.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            If (gResponse = "") Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            GetAttributes(TableNameQB)
            ' Only status 0 fills and returns salesOrderList. Any other code takes the else
            ' branch, with the reason taken from gError and gStatusMessage.
            If (gStatusCode = "0") Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkSalesOrderQueryRs(salesOrderList, "", False, False)

                Return salesOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)
        End Try
    End Function

    ''' <summary>
    ''' Queries sales orders by a named date period instead of explicit dates. The macro stands in
    ''' for the From and To values, so there is no ordering check like the one in the date-range
    ''' functions.
    ''' </summary>
    Public Function GetSalesOrderTxnDateMacro(DateMacro As qbDateMacro, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            salesOrderList = New List(Of SalesOrder)
            Dim lookupList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            ' A fresh builder is used, as in the other queries, so no earlier elements carry over.
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                If MaxReturned > Nothing Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                ' The macro is written inside the same TxnDateRangeFilter aggregate used for
                ' explicit dates, in place of FromTxnDate and ToTxnDate.
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                ' DateMacro is converted to its qbXML tag through the qbDateMacro table in gEnum,
                ' the same way PaidStatus is mapped below.
                .CreateElement("DateMacro", gEnum.GetQBEnumByEnumType(EnumType.qbDateMacro).GetEnumXMLtagByCode(DateMacro))
                .EndAggregate("TxnDateRangeFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate(TableNameQB & "QueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            ' An empty response ends the call before any status is read.
            If (gResponse = "") Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            GetAttributes(TableNameQB)
            ' On success the instance status properties take this request's values, and the walked
            ' list is returned.
            If (gStatusCode = "0") Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkSalesOrderQueryRs(salesOrderList, "", False, False)

                Return salesOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)
        End Try
    End Function

    ''' <summary>
    ''' Returns sales orders for one or more entities given by ListID. The single ListID and the
    ''' optional ListIDs list are merged into one EntityFilter, so a caller can pass either or both.
    ''' </summary>
    Public Function GetSalesOrderByEntityListIDs(ListID As String, Optional ListIDs As List(Of String) = Nothing, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            salesOrderList = New List(Of SalesOrder)
            Dim lookupList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            ' ReturnList starts empty, so when both ListIDs and ListID are Nothing, the request
            ' still carries an EntityFilter, with no ListID children.
            Dim ReturnList As New List(Of String)

            If Not IsNothing(ListIDs) Then
                ' The list is copied, so appending ListID below never changes the caller's list.
                ReturnList = New List(Of String)(ListIDs)
            End If

            ' The single ListID is appended after the list: ListIDs {A, B} with ListID C writes A,
            ' B, C. Nothing is de-duplicated, so a ListID already in ListIDs is written twice.
            If Not IsNothing(ListID) Then
                ReturnList.Add(ListID)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                If MaxReturned > Nothing Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' One ListID element is written per entry, in ReturnList order.
                For Each item In ReturnList
                    .CreateElement("ListID", item)
                Next
                .EndAggregate("EntityFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate(TableNameQB & "QueryRq")
                ' The request is sent with all entity IDs in one EntityFilter, so one response
                ' covers every listed entity.
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            ' An empty response means the send failed; the reason text comes from the shared error
            ' and status values.
            If (gResponse = "") Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            GetAttributes(TableNameQB)
            ' Only status 0 walks the response; any other code returns an empty list with the
            ' reason in errorMsg.
            If (gStatusCode = "0") Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkSalesOrderQueryRs(salesOrderList, "", False, False)

                Return salesOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

        Catch ex As Exception
            ' Exceptions from copying the list, building, sending or walking all end in an empty
            ' list and an ErrorEvent.
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same sequence as GetSalesOrderByEntityListIDs, but matches entities by FullName.
    ''' FullNames is copied and FullName is appended last.
    ''' </summary>
    Public Function GetSalesOrderByEntityFullNames(FullName As String, Optional FullNames As List(Of String) = Nothing, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            salesOrderList = New List(Of SalesOrder)
            Dim lookupList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            Dim ReturnList As New List(Of String)

            If Not IsNothing(FullNames) Then
                ' Copying keeps the caller's FullNames unchanged when FullName is added.
                ReturnList = New List(Of String)(FullNames)
            End If

            ' Only a Nothing FullName is skipped. Any other string is appended, even one already
            ' present in FullNames.
            If Not IsNothing(FullName) Then
                ReturnList.Add(FullName)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                If MaxReturned > Nothing Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' Each name becomes its own FullName element inside EntityFilter, in list order.
                For Each item In ReturnList
                    .CreateElement("FullName", item)
                Next
                .EndAggregate("EntityFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate(TableNameQB & "QueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            If (gResponse = "") Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            GetAttributes(TableNameQB)
            ' Status "0" copies the status into the instance properties and returns the filled
            ' salesOrderList.
            If (gStatusCode = "0") Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkSalesOrderQueryRs(salesOrderList, "", False, False)

                Return salesOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

        Catch ex As Exception
            ' As in the other queries, any exception yields a new empty list, with the message in
            ' errorMsg and ErrorEvent.
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)
        End Try
    End Function

#End Region

End Class
