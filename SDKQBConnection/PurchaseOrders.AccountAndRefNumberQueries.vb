' Adds purchase order queries filtered by account (list ID or full name, with child accounts) or
' by reference number (text match or a from-to range), plus deletion of one purchase order by
' transaction ID. Each query checks the shared connection flag and builds a PurchaseOrderQueryRq
' with the shared XML builder. It then sends the request, reads the response status and walks the
' response into the purchaseOrderList field, which it returns. Data passes through shared
' g-prefixed variables rather than arguments, so the send must come before the status read, and
' the status read before the parse. Every failure returns an empty result, fills the ByRef
' errorMsg and raises ErrorEvent, while a set gCancel raises CancelEvent instead.
Imports System.Runtime.InteropServices
Imports Enumerations
Imports SDKQBConnection.Module_SDKCore


Partial Public Class PurchaseOrders

    'Events

    Public Function GetPurchaseOrderByAccountListIDWithChildren(ListIDWithChildren As String, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        ' Looks up purchase orders by an account list ID, including its child accounts. The
        ' optional flags add line items and linked transactions, PaidStatus narrows by paid state,
        ' and MaxReturned caps the count. Nothing for an Integer is 0, so an omitted MaxReturned
        ' fails the > 0 test and no cap is sent.
        Try
            ' The connection is checked before any XML is built, and the caller gets an empty list
            ' rather than Nothing.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If
            ' A new list object is assigned to the field, so lists returned by earlier calls are
            ' neither cleared nor reused.
            purchaseOrderList = New List(Of PurchaseOrder)
            Dim xmlstrList As List(Of String) = New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancel is polled before the request is built and again after the reply comes back. A
            ' cancel seen at the second poll discards a response that was already received.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            ' A fresh builder, cleared again, keeps elements from a previous request out of this
            ' one.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")
                ' Elements are written in the order they are created, and the qbXML query schema
                ' expects a fixed sequence. MaxReturned, the filter, PaidStatus and the two
                ' include flags must therefore stay in this order.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("AccountFilter", "", "", "")
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("AccountFilter")
                ' qbPaidStatus.All is the default and writes no element, so QuickBooks does not
                ' filter by paid state. Any other code is turned into its XML tag through the
                ' shared enum table.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                ' Include flags are written only when True; False is expressed by leaving the
                ' element out, not by sending 0.
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("PurchaseOrderQueryRq")
                ' The reply is stored in the shared gResponse, which the parse step reads later
                ' instead of taking it as a parameter.
                gResponse = .NewSendRequest()
            End With
            ' The builder is replaced after sending, so the shared instance is empty for the next
            ' caller.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            ' An empty response means no XML came back from the send. The message is then built
            ' from gError and gStatusMessage.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If
            ' The status test below relies on this call having read the response attributes for
            ' the table named by TableNameQB, so it must stay ahead of that test.
            Call GetAttributes(TableNameQB)

            ' Status code "0" is the only success. The object's own status properties are copied
            ' only here, so after a failed call they still hold the values from the last
            ' successful one.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                'Now Parse the gResponse
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                ' The returned reference is the field itself. The next query assigns a new list
                ' and leaves this one intact.
                Return purchaseOrderList
            Else
                ' Any nonzero code, including a warning, returns an empty list just like an error.
                ' A caller therefore cannot tell no matches from failure by the list alone and
                ' must check errorMsg or ErrorEvent.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

        Catch ex As Exception
            ' Any exception, including one raised while building, sending or parsing, ends in the
            ' same empty result, with the exception text in errorMsg.
            errorMsg = "PurchaseOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of PurchaseOrder)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same flow as the list ID query, but names the account by its full name. The
    ''' filter element holds FullNameWithChildren in place of ListIDWithChildren.
    ''' </summary>
    Public Function GetPurchaseOrderByAccountFullNameWithChildren(FullNameWithChildren As String, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If
            purchaseOrderList = New List(Of PurchaseOrder)
            Dim xmlstrList As List(Of String) = New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("AccountFilter", "", "", "")
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("AccountFilter")
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("PurchaseOrderQueryRq")
                ' As in the list ID query, the reply lands in the shared gResponse, so another
                ' request sent before the parse below would overwrite it.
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
            Call GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                'Now Parse the gResponse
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
    ''' Searches by reference number text. MatchCriterion decides how RefNumber is compared and,
    ''' unlike PaidStatus, is always sent after being mapped to its XML tag through the shared enum
    ''' table.
    ''' </summary>
    Public Function GetPurchaseOrderByRefNumberMatch(RefNumber As String, MatchCriterion As Enumerations.qbMatchCriterion, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If
            purchaseOrderList = New List(Of PurchaseOrder)
            Dim xmlstrList As List(Of String) = New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("RefNumberFilter", "", "", "")
                ' Inside RefNumberFilter, MatchCriterion is written before RefNumber to follow the
                ' request's element order.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                .CreateElement("RefNumber", RefNumber)
                .EndAggregate("RefNumberFilter")
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")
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
            Call GetAttributes(TableNameQB)

            ' Success here means the filter was accepted. Which orders match depends on the
            ' criterion QuickBooks applied to RefNumber.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                'Now Parse the gResponse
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
    ''' Returns purchase orders whose reference numbers fall between FromRefNumber and ToRefNumber.
    ''' </summary>
    Public Function GetPurchaseOrderByRefNumberRange(FromRefNumber As String, ToRefNumber As String, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If
            purchaseOrderList = New List(Of PurchaseOrder)
            Dim xmlstrList As List(Of String) = New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("RefNumberRangeFilter", "", "", "")
                ' Both bounds are always written and passed exactly as given, with no check here
                ' that From comes before To.
                .CreateElement("FromRefNumber", FromRefNumber)
                .CreateElement("ToRefNumber", ToRefNumber)
                .EndAggregate("RefNumberRangeFilter")
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")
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
            Call GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                'Now Parse the gResponse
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
    ''' Deletes one purchase order by TxnID and returns True only when the status code is "0".
    ''' Every failure sets errorMsg and raises ErrorEvent.
    ''' </summary>
    Public Function DeletePurchaseOrderFromQuickBooksByTxnID(TxnID As String, Optional ByRef errorMsg As String = "") As Boolean
        ' The delete goes through DeleteTxnRecordFromQB, with TableNameQB naming the transaction
        ' type. The outcome is judged from shared variables rather than a return value.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return False
            End If
            ' gError is cleared first, so a message left by an earlier operation is not taken as a
            ' failure of this delete.
            gError = ""
            Call DeleteTxnRecordFromQB(TxnID, TableNameQB)
            ' Three checks run in order: gError, then the QuickBooks-side error, then the status
            ' code. The first one that fails decides the message and returns False.
            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            ' A QuickBooks-side error counts as failure even when gError stayed empty.
            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            ' Only status "0" confirms the delete, and the TxnID is included in the status event
            ' so listeners can tell which record went.
            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted.TxnID: " & TxnID)
                Return True
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
        Catch ex As Exception
            ' An exception returns False like any other failure, with its message in errorMsg.
            errorMsg = "PurchaseOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try
    End Function
End Class
