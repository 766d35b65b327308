Imports Enumerations
Imports SDKQBConnection.Module_SDKCore

Partial Public Class PurchaseOrders

#Region "Public Members"

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Returns a list with objects of type PurchaseOrder. Returns an empty list if no objects were found.
    ''' </summary>
    ''' <param name="FromModifiedDate">DateTime value for the starting date range filter for the query (Mandatory)</param>
    ''' <param name="ToModifiedDate">DateTime value for the ending date range filter for the query (Mandatory)</param>
    ''' <param name="IncludeLineItems">"Flag to indicate whether line items should be fetched with the query. (Optional, default is False)</param>
    ''' <param name="IncludeLinkedTxns">Flag to indicate whether linked transactions should be returned. (Optional, default is False)</param>
    ''' <param name="PaidStatus">Enum qbPaidStatus to indicate if associated bill should be paid or not. (Optional, default All)</param>
    ''' <param name="MaxReturned">Integer specifying the max amounts of objects to be fetched. (Optional default = 0 for all records)</param>
    ''' <param name="errorMsg">If any problem is found within this method or internally, errorMsg will contain a details message of that error (Optional)</param>
    ''' <remarks>
    ''' This method uses three events:
    ''' <para>StatusEvent: fired istantly with a given status message</para>
    ''' <para>CancelEvent: fired if the process is cancelled according to CancelProcess property in SDK main class</para>
    ''' <para>ErrorEvent: fired if there is an error</para>
    ''' </remarks>
    Public Function GetPurchaseOrderModifiedDateRange(FromModifiedDate As DateTime, ToModifiedDate As DateTime, Optional IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        ' Every failure path returns a new empty list, never Nothing, so an empty result and an
        ' error look alike to the caller; only errorMsg or ErrorEvent tell them apart.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If

            ' Equal dates are rejected too, so From must be strictly earlier than To.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of PurchaseOrder)
            End If

            purchaseOrderList = New List(Of PurchaseOrder)

            Dim ownerIDList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            ' Cancellation is only checked before the request is built and after it returns. A
            ' cancel set while the request runs still waits for the round trip, then discards the
            ' response.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()

                ' qbXML validates element order, so MaxReturned goes before the filter aggregate
                ' and the Include flags and PaidStatus come after it.
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")

                ' Zero or a negative value leaves the element out, which puts no cap on the
                ' result.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                .OpenAggregateOnly("ModifiedDateRangeFilter", "", "", "")
                ' The DateTime is first turned into text in the current culture's format, and
                ' QBFormatDate reformats that text for qbXML.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("ModifiedDateRangeFilter")

                ' All leaves PaidStatus out of the request entirely. Any other value is translated
                ' to its qbXML tag through the shared enum lookup.
                If Not (PaidStatus = qbPaidStatus.All) Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                ' The flags are written only when True; when they are absent QuickBooks uses its
                ' own default.
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("PurchaseOrderQueryRq")

                ' The response is stored in the shared gResponse, and the status checks below read
                ' it from there.
                gResponse = .NewSendRequest()
            End With

            ' A fresh builder is left in the shared gXmlBuilder so that the next request does not
            ' start from this one's content.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            ' An empty response means the request produced nothing to parse; gError and
            ' gStatusMessage carry the reason.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

            'Response Handler Code
            GetAttributes(TableNameQB)
            ' Only status "0" counts as success. Any other code, warnings included, takes the
            ' error branch and returns an empty list.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The list returned below is the same one handed to WalkPurchaseOrderQueryRs here.
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)      'PO specific
                Return purchaseOrderList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If
        Catch ex As Exception
            ' Exceptions use a different message prefix ("table." rather than "table: Error:"), so
            ' code that matches error text has to handle both forms.
            errorMsg = "PurchaseOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of PurchaseOrder)
        End Try
    End Function

    ''' <summary>
    ''' Returns a list with objects of type PurchaseOrder. Returns an empty list if no objects were found.
    ''' </summary>
    ''' <param name="FromTxnDate">DateTime value for the starting date range filter for the query (Mandatory)</param>
    ''' <param name="ToTxnDate">DateTime value for the ending date range filter for the query (Mandatory)</param>
    ''' <param name="IncludeLineItems">"Flag to indicate whether line items should be fetched with the query. (Optional, default is False)</param>
    ''' <param name="IncludeLinkedTxns">Flag to indicate whether linked transactions should be returned. (Optional, default is False)</param>
    ''' <param name="PaidStatus">qbPaidStatus enum to indicate if associated bill should be paid or not. (Optional, default All)</param>
    ''' <param name="MaxReturned">Integer specifying the max amounts of objects to be fetched. (Optional default = 0 for all records)</param>
    ''' <param name="errorMsg">If any problem is found within this method or internally, errorMsg will contain a details message of that error (Optional)</param>
    ''' <remarks>
    ''' This method uses three events:
    ''' <para>StatusEvent: fired istantly with a given status message</para>
    ''' <para>CancelEvent: fired if the process is cancelled according to CancelProcess property in SDK main class</para>
    ''' <para>ErrorEvent: fired if there is an error</para>
    ''' </remarks>
    Public Function GetPurchaseOrderTxnDateRange(FromTxnDate As Date, ToTxnDate As Date, Optional IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If

            If FromTxnDate >= ToTxnDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of PurchaseOrder)
            End If

            purchaseOrderList = New List(Of PurchaseOrder)

            Dim ownerIDList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")

                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                ' Same TxnDateRangeFilter aggregate as the date-macro query, but this one holds
                ' explicit From and To dates instead of a macro.
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                ' The date goes through the same culture-dependent ToString step as in the
                ' modified-date query.
                .CreateElement("FromTxnDate", .QBFormatDate(FromTxnDate.ToString))
                .CreateElement("ToTxnDate", .QBFormatDate(ToTxnDate.ToString))
                .EndAggregate("TxnDateRangeFilter")

                If Not (PaidStatus = qbPaidStatus.All) Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("PurchaseOrderQueryRq")

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

            'Response Handler Code
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The same shared list field is filled and returned here as in the other queries.
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)      'PO specific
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
    ''' Returns a list with objects of type PurchaseOrder. Returns an empty list if no objects were found.
    ''' </summary>
    ''' <param name="DateMacro">Enum qbDateMacro member to specify the date range macro for the query</param>
    ''' <param name="IncludeLineItems">Flag to indicate whether line items should be fetched with the query. (Optional, default is False)</param>
    ''' <param name="IncludeLinkedTxns">Flag to indicate whether linked transactions should be returned. (Optional, default is False)</param>
    ''' <param name="PaidStatus">Enum qbPaidStatus to indicate if associated bill should be paid or not. (Optional, default All)</param>
    ''' <param name="MaxReturned">Integer specifying the max amounts of objects to be fetched. (Optional default = 0 for all records)</param>
    ''' <param name="errorMsg">If any problem is found within this method or internally, errorMsg will contain a details message of that error (Optional)</param>
    ''' <remarks>
    ''' This method uses three events:
    ''' <para>StatusEvent: fired istantly with a given status message</para>
    ''' <para>CancelEvent: fired if the process is cancelled according to CancelProcess property in SDK main class</para>
    ''' <para>ErrorEvent: fired if there is an error</para>
    ''' </remarks>
    Public Function GetPurchaseOrderTxnDateMacro(DateMacro As qbDateMacro, Optional IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If

            ' This query takes no dates, so there is no range check before the list is created.
            purchaseOrderList = New List(Of PurchaseOrder)

            Dim ownerIDList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")

                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                ' The macro goes inside TxnDateRangeFilter in place of From and To dates, so the
                ' range is resolved by QuickBooks at query time.
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                ' The qbDateMacro value is translated to its qbXML tag through the shared enum
                ' lookup, the same way PaidStatus is.
                .CreateElement("DateMacro", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbDateMacro).GetEnumXMLtagByCode(DateMacro))
                .EndAggregate("TxnDateRangeFilter")

                If Not (PaidStatus = qbPaidStatus.All) Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("PurchaseOrderQueryRq")

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

            'Response Handler Code
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)      'PO specific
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
    ''' Returns a list with objects of type PurchaseOrder.Returns en empty list if no objects were found.
    ''' </summary>
    ''' <param name="ListID">ListID for QuickBooks entity (Mandatory, if ListIDs is provided, otherwise congrats warrior, you'll have a lovely empty string)</param>
    ''' <param name="ListIDs">List of string representing multiple ListID's from QuickBooks entities (Optional)</param>
    ''' <param name="IncludeLineItems">Flag to indicate whether line items should be fetched with the query. (Optional, default is False)</param>
    ''' <param name="IncludeLinkedTxns">Flag to indicate whether linked transactions should be returned. (Optional, default is False)</param>
    ''' <param name="PaidStatus">Enum qbPaidStatus to indicate if associated bill should be paid or not. (Optional, default All)</param>
    ''' <param name="MaxReturned">Integer specifying the max amounts of objects to be fetched. (Optional default = 0 for all records)</param>
    ''' <param name="errorMsg">If any problem is found within this method or internally, errorMsg will contain details message of that error (Optional)</param>
    ''' <remarks>
    ''' This method uses three events:
    ''' <para>StatusEvent: fired istantly with a given status message</para>
    ''' <para>CancelEvent: fired if the process is cancelled according to CancelProcess property in SDK main class</para>
    ''' <para>ErrorEvent: fired if there is an error</para>
    ''' </remarks>
    Public Function GetPurchaseOrderByEntityListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of PurchaseOrder)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If

            purchaseOrderList = New List(Of PurchaseOrder)

            Dim ownerIDList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            ' Holds every ID that goes into the EntityFilter.
            Dim listOfIDS As New List(Of String)

            If Not (IsNothing(ListIDs)) Then
                listOfIDS = New List(Of String)(ListIDs)
            End If

            ' ListID is appended after the entries from ListIDs, so it is the last ListID in the
            ' filter. Only Nothing is skipped here.
            If Not (IsNothing(ListID)) Then
                listOfIDS.Add(ListID)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")

                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                ' All IDs go into one EntityFilter, with one ListID element for each ID, so the
                ' request filters on those entities.
                .OpenAggregateOnly("EntityFilter", "", "", "")
                For Each v As String In listOfIDS
                    .CreateElement("ListID", v)
                Next
                .EndAggregate("EntityFilter")


                If Not (PaidStatus = qbPaidStatus.All) Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                ' PaidStatus and the flags follow the EntityFilter, keeping the same element order as the other
                ' queries.
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("PurchaseOrderQueryRq")

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of PurchaseOrder)
            End If

            'Response Handler Code
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)      'PO specific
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

#End Region

#Region "Events"

#End Region

End Class
