' Adds five SalesOrder queries that fetch sales orders from QuickBooks, filtered by one entity or
' by one or more accounts, given as list IDs or full names, with or without children. Each follows
' the same path: check gConnected and gCancel, build a SalesOrderQueryRq in gXmlBuilder, send it
' with NewSendRequest into gResponse, check gCancel again, call GetAttributes and, when
' gStatusCode is "0", let WalkSalesOrderQueryRs fill salesOrderList. Progress, cancel and errors
' go out through StatusEvent, CancelEvent and ErrorEvent. Every failure path returns a new empty
' list and puts the text in errorMsg. They work through shared state (gXmlBuilder, gResponse, the
' gStatus values and salesOrderList), so each call overwrites what the last one left there.
Option Strict Off
Option Explicit On

Imports Enumerations
Imports SDKDatabase
Imports System.Collections.Generic
Partial Public Class SalesOrders


#Region " Properties "

#End Region

#Region " Events "
#End Region


    ''' <summary>
    ''' Returns sales orders whose entity is the given list ID or one of its children, sending a
    ''' single ListIDWithChildren inside EntityFilter. A MaxReturned of 0 or less sends no limit. An
    ''' empty result can mean either no matches or a failure. errorMsg is set only on the failure
    ''' paths and is left unchanged on success, so callers tell the two apart by it.
    ''' </summary>
    Public Function GetSalesOrderByEntityListIDWithChildren(ByVal ListIDWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)

        Try

            ' Checked before anything is built, so a missing connection never reaches
            ' NewSendRequest. errorMsg and ErrorEvent get the same text.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            'resets
            salesOrderList = New List(Of SalesOrder)
            Dim ListIDs As New List(Of String)

            ' salesOrderList was just given a fresh list, so a list returned by an earlier call is
            ' not changed by this one. The early returns below hand back yet another new empty
            ' list, not this field.
            RaiseEvent StatusEvent("Querying QuickBooks")

            'check for cancel
            If gCancel Then
                ' A cancel seen here returns before any request is built or sent.
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            'start with wrapper to build xml aggregates and elements
            gXmlBuilder = New XMLBLDR

            ' Elements are added between the SalesOrderQueryRq open and its EndAggregate in call
            ' order, which is the order they take in the request.
            With gXmlBuilder

                .NewClear()

                'QUERY
                .OpenAggregateOnly("SalesOrderQueryRq", "", "", "")

                'data
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))

                ' Keep the child order as shown: MaxReturned, then the filter, then PaidStatus and the
                ' include flags. qbXML checks the order of elements in a request.
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' Exactly one ListIDWithChildren is sent, and the value is passed through as
                ' given.
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("EntityFilter")

                ' All is the default, so it sends nothing. Other values are turned into
                ' their qbXML tag through the enum lookup.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                ' Each flag is sent only when True, with the value "1". False leaves the element
                ' out rather than sending a zero.
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                ' Closes the query aggregate. The result of NewSendRequest becomes gResponse,
                ' which every check below reads.
                .EndAggregate("SalesOrderQueryRq")

                'open connection and process, estabish gXmlResponse
                gResponse = .NewSendRequest()

            End With


            'resets
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            'check for cancel
            If gCancel Then
                ' This second cancel check runs after the request has been answered, so cancelling
                ' here drops the response without walking it.
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            'check for no response
            If gResponse = "" Then
                ' An empty gResponse is treated as a failed send. The message is built from gError
                ' and gStatusMessage as they stand after the send.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            ' GetAttributes runs with TableNameQB before the status test. gStatusCode,
            ' gStatusSeverity and gStatusMessage are read right after it.
            Call GetAttributes(TableNameQB)

            ' The code is compared as the string "0". Any other value goes to the Else branch and
            ' returns an empty list.
            If gStatusCode = "0" Then

                ' The status properties are copied only on success. After a failed call they still
                ' hold the values from the last successful one.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'process gXmlResponse into local array
                Call WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                ' WalkSalesOrderQueryRs fills salesOrderList in place, so the field and the
                ' returned list are the same object.
                Return salesOrderList

            Else

                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)

            End If


        Catch ex As Exception

            ' Any exception from building, sending or walking ends here. Its message goes to both
            ' errorMsg and ErrorEvent and an empty list is returned, so no exception leaves the
            ' method.
            errorMsg = "SalesOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)

        End Try


    End Function

    ''' <summary>
    ''' Same flow as GetSalesOrderByEntityListIDWithChildren, but the EntityFilter carries
    ''' FullNameWithChildren. The entity and its children are therefore matched by full name instead
    ''' of list ID.
    ''' </summary>
    Public Function GetSalesOrderByEntityFullNameWithChildren(ByVal FullNameWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)

        Try

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            'resets
            salesOrderList = New List(Of SalesOrder)
            Dim ListIDs As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            'check for cancel
            If gCancel Then
                ' A cancel here skips the request entirely, as in the list-ID variant.
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            'start with wrapper to build xml aggregates and elements
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder

                .NewClear()

                'QUERY
                .OpenAggregateOnly("SalesOrderQueryRq", "", "", "")

                'data
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))

                ' The filter goes after MaxReturned and before PaidStatus, the same order used in
                ' GetSalesOrderByEntityListIDWithChildren.
                .OpenAggregateOnly("EntityFilter", "", "", "")
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("EntityFilter")

                ' PaidStatus is mapped to its qbXML tag the same way as in the list-ID variant.
                ' All adds nothing here either.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("SalesOrderQueryRq")

                'open connection and process, estabish gXmlResponse
                gResponse = .NewSendRequest()

            End With


            'resets
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            'check for cancel
            If gCancel Then
                ' The request has already been sent and answered at this point, so this cancel
                ' only discards gResponse.
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            'check for no response
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            Call GetAttributes(TableNameQB)

            ' Only a "0" status leads to WalkSalesOrderQueryRs. Every other code returns an empty
            ' list with gError and gStatusMessage in errorMsg.
            If gStatusCode = "0" Then

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'process gXmlResponse into local array
                Call WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                Return salesOrderList

            Else

                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)

            End If


        Catch ex As Exception

            errorMsg = "SalesOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)

        End Try

    End Function


    ''' <summary>
    ''' Takes one list ID plus an optional list of more and sends all of them as repeated ListID
    ''' elements inside AccountFilter. Orders tied to any of those accounts match.
    ''' </summary>
    Public Function GetSalesOrderByAccountListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)

        Try

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            'resets
            salesOrderList = New List(Of SalesOrder)
            Dim qbListIDs As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            'check for cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            'start with wrapper to build xml aggregates and elements
            Dim ids As New List(Of String)
            ' The caller's list is copied rather than used directly, so adding ListID below never
            ' changes it. Example: ListIDs {"A","B"} with ListID "C" sends ListID A, B, C in that
            ' order, and duplicates are sent as they are.
            If Not IsNothing(ListIDs) Then ids = New List(Of String)(ListIDs)
            ' Only Nothing is skipped, so an empty string is still added. If both arguments are
            ' Nothing, AccountFilter is sent with no ListID inside it.
            If Not IsNothing(ListID) Then ids.Add(ListID)
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder

                .NewClear()

                'QUERY
                .OpenAggregateOnly("SalesOrderQueryRq", "", "", "")

                'data
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))

                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' Writes one ListID element per entry in ids, in list order, all inside the single
                ' AccountFilter aggregate.
                For Each sublistid As String In ids
                    .CreateElement("ListID", sublistid)
                Next
                .EndAggregate("AccountFilter")

                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("SalesOrderQueryRq")

                'open connection and process, estabish gXmlResponse
                gResponse = .NewSendRequest()

            End With


            'resets
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            'check for cancel
            If gCancel Then
                ' Cancelling after the send discards the answer, and salesOrderList stays empty.
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            'check for no response
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            Call GetAttributes(TableNameQB)

            ' Success is judged only by gStatusCode. StatusSeverity and StatusMessage are copied,
            ' not tested.
            If gStatusCode = "0" Then

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'process gXmlResponse into local array
                Call WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                Return salesOrderList

            Else

                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)

            End If


        Catch ex As Exception

            errorMsg = "SalesOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)

        End Try


    End Function

    ''' <summary>
    ''' Full-name counterpart of GetSalesOrderByAccountListIDs. It merges one name and an optional
    ''' list in the same way and sends them as repeated FullName elements in AccountFilter.
    ''' </summary>
    Public Function GetSalesOrderByAccountFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)

        Try

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            'resets
            salesOrderList = New List(Of SalesOrder)
            Dim ListIDs As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            'check for cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If


            'start with wrapper to build xml aggregates and elements
            Dim ids As New List(Of String)
            ' Example: FullNames {"X"} with FullName "Y" sends FullName X, then Y. FullNames
            ' itself is unchanged because ids is a copy.
            If Not IsNothing(FullNames) Then ids = New List(Of String)(FullNames)
            If Not IsNothing(FullName) Then ids.Add(FullName)
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder

                .NewClear()

                'QUERY
                .OpenAggregateOnly("SalesOrderQueryRq", "", "", "")

                'data
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))

                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' The loop variable keeps the name sublistid but holds a full name in this method.
                For Each sublistid As String In ids
                    .CreateElement("FullName", sublistid)
                Next
                .EndAggregate("AccountFilter")

                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("SalesOrderQueryRq")

                'open connection and process, estabish gXmlResponse
                gResponse = .NewSendRequest()

            End With


            'resets
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            'check for cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            'check for no response
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            Call GetAttributes(TableNameQB)

            ' On "0" the list is walked and returned. Otherwise the error text is built from
            ' gError and gStatusMessage, as in the other methods.
            If gStatusCode = "0" Then

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'process gXmlResponse into local array
                Call WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                Return salesOrderList

            Else

                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)

            End If


        Catch ex As Exception

            errorMsg = "SalesOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)

        End Try


    End Function

    ''' <summary>
    ''' Account counterpart of GetSalesOrderByEntityListIDWithChildren. One ListIDWithChildren
    ''' inside AccountFilter matches orders for that account and its child accounts.
    ''' </summary>
    Public Function GetSalesOrderByAccountListIDWithChildren(ByVal ListIDWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)

        Try

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            'resets
            salesOrderList = New List(Of SalesOrder)
            Dim ListIDs As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            'check for cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If


            'start with wrapper to build xml aggregates and elements
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder

                .NewClear()

                'QUERY
                .OpenAggregateOnly("SalesOrderQueryRq", "", "", "")

                'data
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))

                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' A single value only. To query several unrelated accounts,
                ' GetSalesOrderByAccountListIDs takes a list.
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("AccountFilter")

                ' The PaidStatus, IncludeLineItems and IncludeLinkedTxns handling matches the
                ' other four methods, so the request differs only in its filter.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("SalesOrderQueryRq")

                'open connection and process, estabish gXmlResponse
                gResponse = .NewSendRequest()

            End With


            'resets
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            'check for cancel
            If gCancel Then
                ' As in the other methods, a cancel after the send returns an empty list and
                ' raises CancelEvent instead of ErrorEvent.
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            'check for no response
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            Call GetAttributes(TableNameQB)

            ' salesOrderList is filled only on this branch. Every other return gives a new empty
            ' list.
            If gStatusCode = "0" Then

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'process gXmlResponse into local array
                Call WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                Return salesOrderList

            Else

                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesOrder)

            End If


        Catch ex As Exception

            ' The exception text is prefixed the same way in errorMsg and ErrorEvent, so a caller
            ' that reads only one of them sees the same message.
            errorMsg = "SalesOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)

        End Try


    End Function

End Class
