' Queries QuickBooks for purchase orders, filtered either by entity (a list of full names, a
' ListID with children, or a full name with children) or by account (a list of ListIDs or a list
' of full names). Every public function follows the same path. It checks the shared gConnected and
' gCancel flags, builds a PurchaseOrderQueryRq with the shared gXmlBuilder and sends it. It then
' checks gResponse and gStatusCode, hands the class's purchaseOrderList to
' WalkPurchaseOrderQueryRs and returns that list. Each call overwrites the shared fields
' (gXmlBuilder, gResponse, purchaseOrderList), so calls on one instance must not overlap. Failures
' and cancellations return a new empty list and report through errorMsg, ErrorEvent or
' CancelEvent.
Option Strict Off
Option Explicit On
Imports Enumerations

Partial Public Class PurchaseOrders


    ''' <summary>
    ''' Returns purchase orders whose entity matches any of the names gathered from FullNames plus
    ''' FullName. The optional flags add line items, linked transactions, a paid-status filter and a
    ''' result cap. errorMsg is written only on a failure path and is never cleared, so a reused
    ''' variable keeps an earlier message after a success.
    ''' </summary>
    Public Function GetPurchaseOrderByEntityFullNames(FullName As String, Optional FullNames As List(Of String) = Nothing, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            ' Every early exit returns a fresh empty list, so an empty result alone cannot tell a
            ' failure from a query that matched nothing. errorMsg and the raised events are what
            ' separate the two.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If
            ' The class field is replaced rather than cleared, so a list returned by an earlier
            ' call is not emptied by this one. This new instance is the one filled and returned on
            ' success.
            purchaseOrderList = New List(Of PurchaseOrder)
            Dim gAccountLists As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' A cancellation here stops before any request is built. errorMsg is left unchanged
            ' and only CancelEvent is raised.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            Dim gEntityList As New List(Of String)
            ' The caller's FullNames list is copied, so a non-Nothing FullName appended below does
            ' not change the caller's list. An empty string is not Nothing and is sent as a blank
            ' FullName.
            If IsNothing(FullNames) = False Then gEntityList = New List(Of String)(FullNames)
            ' FullName is appended after the copied list, so FullNames {"A","B"} with FullName "C"
            ' sends A, B, C in that order. With both Nothing the list is empty, and the
            ' EntityFilter below is written with no FullName children.
            If IsNothing(FullName) = False Then gEntityList.Add(FullName)
            ' A new builder is created and then cleared, so nothing from a previous request
            ' carries into this one.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")
                ' MaxReturned is sent only when positive: 25 yields a MaxReturned element of 25,
                ' while 0 or any negative value omits the element.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                ' Elements are written in a fixed sequence: MaxReturned, the filter aggregate,
                ' PaidStatus, IncludeLineItems, IncludeLinkedTxns. qbXML checks element order, so
                ' a new element must go where the schema expects it, not simply at the end.
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' Names are sent as given, one FullName element each, with no de-duplication.
                For Each entityItem In gEntityList
                    .CreateElement("FullName", entityItem)
                Next
                .EndAggregate("EntityFilter")

                ' qbPaidStatus.All is expressed by leaving PaidStatus out. Any other code is
                ' turned into its XML tag through the qbPaidStatus entry of gEnum.
                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                ' Both include flags are sent as "1" only when True; False omits the element
                ' rather than sending a zero.
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("PurchaseOrderQueryRq")
                ' The result is stored in the shared gResponse, which the checks below read.
                gResponse = .NewSendRequest()
            End With
            ' The builder used for the send is replaced right after it, so the shared gXmlBuilder
            ' holds a fresh instance once the request is out.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel seen after the send discards the response, even a good one, before it is
            ' parsed.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            ' An empty response is treated as a failed send. The message is built from gError and
            ' gStatusMessage as they stand at this point.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

            ' GetAttributes runs on TableNameQB before gStatusCode is compared. Only the string
            ' "0" counts as success, and any other code takes the error branch.
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                ' Status values are copied onto this instance before parsing, so callers can read
                ' them after a successful return. WalkPurchaseOrderQueryRs receives the same list
                ' instance that is returned.
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                Return purchaseOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

        Catch ex As Exception
            ' Any exception from building, sending or parsing ends here as an empty list, with
            ' ex.Message in both errorMsg and ErrorEvent.
            errorMsg = "PurchaseOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of PurchaseOrder)
        End Try
    End Function
    ''' <summary>
    ''' Returns purchase orders for the entity with this ListID and its child entities, sending a
    ''' single ListIDWithChildren element inside EntityFilter. The value is passed to the builder
    ''' unchecked. Everything outside the filter behaves as in GetPurchaseOrderByEntityFullNames.
    ''' </summary>
    Public Function GetPurchaseOrderByEntityListIDWithChildren(ListIDWithChildren As String, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If
            purchaseOrderList = New List(Of PurchaseOrder)
            Dim gAccountLists As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")
                ' As above, 0 or a negative MaxReturned leaves the element out.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("EntityFilter", "", "", "")
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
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
                .EndAggregate("PurchaseOrderQueryRq")
                ' gResponse is overwritten here, so any earlier response in it is lost.
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel seen after the send drops the response before parsing.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

            ' Success again depends on gStatusCode equalling "0" after GetAttributes has run.
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                Return purchaseOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

        Catch ex As Exception
            errorMsg = "PurchaseOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of PurchaseOrder)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetPurchaseOrderByEntityListIDWithChildren, but the single EntityFilter element
    ''' is FullNameWithChildren, so the named entity and its children are matched by full name.
    ''' </summary>
    Public Function GetPurchaseOrderByEntityFullNameWithChildren(FullNameWithChildren As String, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If
            purchaseOrderList = New List(Of PurchaseOrder)
            Dim gAccountLists As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' Only one name is accepted here; there is no list form of this filter in this
                ' method.
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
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
                .EndAggregate("PurchaseOrderQueryRq")
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

            GetAttributes(TableNameQB)
            ' On any code other than "0", the Me.Status properties keep their values from the last
            ' successful call.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                Return purchaseOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

        Catch ex As Exception
            errorMsg = "PurchaseOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of PurchaseOrder)
        End Try
    End Function

    ''' <summary>
    ''' Switches from entity to account: purchase orders are matched through an AccountFilter
    ''' holding one ListID element per ID. ListIDs is copied into a new list, so appending ListID
    ''' does not change the caller's list. ListID, when not Nothing, goes last.
    ''' </summary>
    Public Function GetPurchaseOrderByAccountListIDs(ListID As String, Optional ListIDs As List(Of String) = Nothing, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If
            purchaseOrderList = New List(Of PurchaseOrder)
            Dim gAccountLists As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            Dim gEntityList As New List(Of String)
            If IsNothing(ListIDs) = False Then gEntityList = New List(Of String)(ListIDs)
            ' With ListIDs {"X"} and ListID Nothing, only X is sent. With both Nothing, the
            ' AccountFilter is written empty.
            If IsNothing(ListID) = False Then gEntityList.Add(ListID)
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                ' Each ID becomes a separate child of AccountFilter. The loop does not remove
                ' duplicates, so a repeated ID is sent twice.
                .OpenAggregateOnly("AccountFilter", "", "", "")
                For Each entityItem In gEntityList
                    .CreateElement("ListID", entityItem)
                Next
                .EndAggregate("AccountFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("PurchaseOrderQueryRq")
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            ' Same empty-response rule as the entity queries: errorMsg and ErrorEvent carry the
            ' current gError and gStatusMessage.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                ' purchaseOrderList here is the instance created at the start of this call, not
                ' one left over from an earlier query.
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                Return purchaseOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

        Catch ex As Exception
            errorMsg = "PurchaseOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of PurchaseOrder)
        End Try
    End Function

    ''' <summary>
    ''' Account counterpart of GetPurchaseOrderByEntityFullNames: the same merge of FullNames and
    ''' FullName, but each name becomes a FullName inside AccountFilter instead of EntityFilter.
    ''' </summary>
    Public Function GetPurchaseOrderByAccountFullNames(FullName As String, Optional FullNames As List(Of String) = Nothing, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If
            purchaseOrderList = New List(Of PurchaseOrder)
            Dim gAccountLists As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            Dim gEntityList As New List(Of String)
            If IsNothing(FullNames) = False Then gEntityList = New List(Of String)(FullNames)
            ' With FullName and FullNames both Nothing, the request is still sent, with an
            ' AccountFilter that has no FullName children.
            If IsNothing(FullName) = False Then gEntityList.Add(FullName)
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("AccountFilter", "", "", "")
                For Each entityItem In gEntityList
                    .CreateElement("FullName", entityItem)
                Next
                .EndAggregate("AccountFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("PurchaseOrderQueryRq")
                gResponse = .NewSendRequest()
            End With
            ' The builder is renewed here as in the other queries, before the cancel and status
            ' checks.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

            GetAttributes(TableNameQB)
            ' The success path returns the filled class field. The error branch returns a separate
            ' empty list and leaves the field as the empty instance created at the start of this
            ' call.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                Return purchaseOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

        Catch ex As Exception
            ' As in each query here, the exception text goes to both errorMsg and ErrorEvent, and
            ' the caller still gets a non-Nothing list.
            errorMsg = "PurchaseOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of PurchaseOrder)
        End Try
    End Function

End Class
