' Queries QuickBooks for purchase orders and returns them as lists of PurchaseOrder objects, or
' returns only their count. Each public query takes the same path: check gConnected, reset
' purchaseOrderList, build a PurchaseOrderQuery with gXmlBuilder, send it into gResponse, read the
' status with GetAttributes, then let WalkPurchaseOrderQueryRs fill the list. The request builder,
' the response and the status values all live in shared globals, so two queries running at once
' would overwrite each other's request and response. Failures raise ErrorEvent and set errorMsg.
' Exceptions inside a query are caught, and the query then returns an empty list or -1.
Imports System.Data.SqlClient
Imports SDKDatabase
Imports Enumerations

Partial Public Class PurchaseOrders

    ''' <summary>
    ''' Each query method points this field at a fresh list before filling it, and a successful
    ''' query returns that same instance. A list a caller already holds is therefore replaced by the
    ''' next query, not cleared or refilled.
    ''' </summary>
    Public purchaseOrderList As List(Of PurchaseOrder) = New List(Of PurchaseOrder)
    Public purchaseOrderListToUpd As List(Of PurchaseOrder) = New List(Of PurchaseOrder)
    ''' <summary>
    ''' These three copy the global status only when a query's status code is "0". After a failed
    ''' query they still hold the values from the last successful one.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' This name is passed to GetAttributes and GetRecordCountAttributes after each request has
    ''' been sent.
    ''' </summary>
    Public Const TableNameQB As String = "PurchaseOrder"
    Public Const TableNameDB As String = "purchaseorder"
    Public Const EnumTableName As qbTableName = qbTableName.PurchaseOrder
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Private mRecordCount As Integer = 0

    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler
    Private errorList As List(Of ErrorClass) = New List(Of ErrorClass)
    Private mResponseQueue As Queue(Of String) = New Queue(Of String)
    Private mPurchaseOrderParsedQueue As Queue(Of List(Of PurchaseOrder)) = New Queue(Of List(Of PurchaseOrder))

    ''' <summary>
    ''' This assigns a new list instead of clearing the old one, so a list obtained earlier through
    ''' GetErrorList keeps its entries.
    ''' </summary>
    Public Sub ClearErrorList()
        errorList = New List(Of ErrorClass)
    End Sub
    ''' <summary>
    ''' Returns the live list itself, not a copy, so changes a caller makes to it show up here.
    ''' </summary>
    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property
    ''' <summary>
    ''' Returns the count reported by a metadata-only query, or -1 if there is no connection, the
    ''' call is cancelled, the response is empty, the count does not parse or an exception occurs.
    ''' MaxReturned is not read. As a side effect, purchaseOrderList is reset to an empty list.
    ''' </summary>
    Public Function GetPurchaseOrderRecordCount(Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return -1
            End If

            purchaseOrderList = New List(Of PurchaseOrder)
            Dim PurchaseOrdersListNameFilter As List(Of String) = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is checked both before and after sending, so a cancel that arrives
            ' during the request still discards the response.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1
            End If
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                ' MetaDataOnly with a Start iterator asks for the count, unlike the full queries
                ' below, which pass empty strings here.
                .OpenAggregateOnly(qbEntityMsgRqType.PurchaseOrderQuery, qbRsqType.MetaDataOnly, qbIteratorType.Start, "")
                ' Int32.MaxValue is sent as the limit, so no smaller cap reduces the count.
                .CreateElement(qbFieldName.MaxReturned, "2147483647")
                .EndAggregate(qbEntityMsgRqType.PurchaseOrderQuery)
                gResponse = gXmlBuilder.NewSendRequest()
            End With
            ' The builder is replaced after sending, so the next request does not start with this
            ' one's elements.
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            ' An empty response is treated as a failed send, and gError and gStatusMessage are
            ' reported in its place.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If

            Call GetRecordCountAttributes(TableNameQB)

            ' TryParse also writes into the global gtotalRecord. For example, gRetCount "37" sets
            ' gtotalRecord to 37 and returns 37, while an unparsable value sets gtotalRecord to 0
            ' and returns -1.
            If Int32.TryParse(gRetCount, gtotalRecord) Then
                Return Int32.Parse(gRetCount)
            Else
                Return -1
            End If

        Catch ex As Exception
            errorMsg = "PurchaseOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Fetches every purchase order, optionally with line items and linked transactions. PaidStatus
    ''' filters by payment state, and MaxReturned caps the number returned only when it is above 0.
    ''' Any failure returns a new empty list, not purchaseOrderList.
    ''' </summary>
    Public Function GetAllPurchaseOrder(Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If

            purchaseOrderList = New List(Of PurchaseOrder)
            Dim PurchaseOrdersListNameFilter As List(Of String) = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(qbEntityMsgRqType.PurchaseOrderQuery, "", "", "")
                ' When MaxReturned is 0 or negative, no MaxReturned element is written, so the
                ' request carries no limit.
                If MaxReturned > 0 Then
                    .CreateElement(qbFieldName.MaxReturned, CStr(MaxReturned))
                End If
                ' Each flag adds its element only when True, and the element's value is
                ' qbBooleanValue.Include.
                If IncludeLineItems = True Then
                    .CreateElement(qbFieldName.IncludeLineItems, qbBooleanValue.Include)
                End If
                If IncludeLinkedTxns = True Then
                    .CreateElement(qbFieldName.IncludeLinkedTxns, qbBooleanValue.Include)
                End If

                ' All writes no PaidStatus element. Other values are sent as the XML tag
                ' mapped from the enum code.
                If Not PaidStatus = qbPaidStatus.All Then
                    .CreateElement(qbFieldName.PaidStatus, gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                .EndAggregate(qbEntityMsgRqType.PurchaseOrderQuery)
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR()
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

            ' This is called before the gStatusCode check that follows, and that check depends on
            ' it.
            Call GetAttributes(TableNameQB)

            ' Success is the exact string "0". Any other status code returns an empty list and
            ' raises ErrorEvent, even though a response arrived.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The response is parsed into purchaseOrderList, the list that was emptied at the
                ' start of this call.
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
    ''' Merges the single TxnID and the TxnIDs list into one filter, with the list entries first.
    ''' TxnIDs {"A","B"} plus TxnID "C" sends A, B, C in that order. Duplicates are sent as given.
    ''' If both are Nothing, no TxnID element is written and the query is not filtered by ID.
    ''' </summary>
    Public Function GetPurchaseOrderByTxnIDs(TxnID As String, Optional TxnIDs As List(Of String) = Nothing,
                                             Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False,
                                        Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If

            purchaseOrderList = New List(Of PurchaseOrder)
            Dim PurchaseOrdersListNameFilter As List(Of String) = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If
            ' The list starts empty, so a Nothing TxnIDs argument still leaves a list that TxnID
            ' can be added to.
            Dim TxnIDFinal As New List(Of String)

            If Not IsNothing(TxnIDs) Then
                ' This assigns a copy of the caller's list, so adding TxnID below does not change
                ' the list the caller passed in.
                TxnIDFinal = New List(Of String)(TxnIDs)
            End If

            If Not IsNothing(TxnID) Then
                TxnIDFinal.Add(TxnID)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(qbEntityMsgRqType.PurchaseOrderQuery, "", "", "")

                ' One TxnID element is written per entry, ahead of the MaxReturned and include
                ' elements, which keep the same order as in GetAllPurchaseOrder.
                For Each ID As String In TxnIDFinal
                    .CreateElement(qbFieldName.TxnID, ID)
                Next

                If MaxReturned > 0 Then
                    .CreateElement(qbFieldName.MaxReturned, CStr(MaxReturned))
                End If
                If IncludeLineItems = True Then
                    .CreateElement(qbFieldName.IncludeLineItems, qbBooleanValue.Include)
                End If
                If IncludeLinkedTxns = True Then
                    .CreateElement(qbFieldName.IncludeLinkedTxns, qbBooleanValue.Include)
                End If
                .EndAggregate(qbEntityMsgRqType.PurchaseOrderQuery)
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            ' A failure here returns a new empty list. purchaseOrderList is left as the empty list
            ' set at the start of this call.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

            Call GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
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
    ''' Merges RefNumber and RefNumbers the same way GetPurchaseOrderByTxnIDs merges IDs, with the
    ''' list entries first and the single value last. When both are Nothing, only the other filters
    ''' apply.
    ''' </summary>
    Public Function GetPurchaseOrderByRefNumbers(RefNumber As String, Optional RefNumbers As List(Of String) = Nothing, Optional RefNumberCaseSensitive As Boolean = False,
                                                 Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False,
                                        Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If

            purchaseOrderList = New List(Of PurchaseOrder)
            Dim PurchaseOrdersListNameFilter As List(Of String) = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            ' Starting from an empty list means a Nothing RefNumbers argument still accepts
            ' RefNumber.
            Dim RefNumbersFinal As New List(Of String)
            If Not IsNothing(RefNumbers) Then
                ' A copy of the caller's list is used, so RefNumber below is not appended to it.
                RefNumbersFinal = New List(Of String)(RefNumbers)
            End If
            If Not IsNothing(RefNumber) Then
                RefNumbersFinal.Add(RefNumber)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(qbEntityMsgRqType.PurchaseOrderQuery, "", "", "")

                For Each refNum As String In RefNumbersFinal

                    ' A single flag picks the element name for every reference number: with True,
                    ' all of them are written as RefNumberCaseSensitive, and with False, all as
                    ' RefNumber. One request never mixes the two.
                    If RefNumberCaseSensitive Then
                        .CreateElement(qbFieldName.RefNumberCaseSensitive, refNum)
                    Else
                        .CreateElement(qbFieldName.RefNumber, refNum)
                    End If

                Next

                If MaxReturned > 0 Then
                    .CreateElement(qbFieldName.MaxReturned, CStr(MaxReturned))
                End If
                If IncludeLineItems = True Then
                    .CreateElement(qbFieldName.IncludeLineItems, qbBooleanValue.Include)
                End If
                If IncludeLinkedTxns = True Then
                    .CreateElement(qbFieldName.IncludeLinkedTxns, qbBooleanValue.Include)
                End If
                ' This uses the same PaidStatus mapping as GetAllPurchaseOrder: All writes
                ' nothing, and any other value writes the XML tag for its code.
                If Not PaidStatus = qbPaidStatus.All Then
                    .CreateElement(qbFieldName.PaidStatus, gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                .EndAggregate(qbEntityMsgRqType.PurchaseOrderQuery)
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR()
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

            ' As in the other queries, the status fields are updated and the response walked only
            ' when the status code is exactly "0".
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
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

End Class
