' Builds InvoiceQueryRq requests that select invoices either by entity (ListIDWithChildren or
' FullNameWithChildren) or by account (a list of ListIDs, a list of FullNames, or
' ListIDWithChildren), sends them through the shared gXmlBuilder, and turns the reply into a list
' of Invoice objects. Every method follows the same sequence: check gConnected, reset the shared
' invoiceList, check gCancel, build and send the request, check gCancel again, validate gResponse,
' call GetAttributes, then copy the status fields and run WalkInvoiceQueryRs. The request, the
' response, the status values and invoiceList all live in class-level or global state, so two
' calls running at once would overwrite each other's data. Failures are reported by returning an
' empty list, setting errorMsg and raising ErrorEvent rather than by throwing.
Imports Enumerations

Partial Public Class Invoices

#Region "Events"

#End Region


#Region "Query"

#Region "Entity"

    ''' <summary>
    ''' Get the Data from Quickbooks database for Invoices
    ''' </summary>
    ''' <param name="ListIDWithChildren"></param>
    ''' <param name="IncludeLineItems"></param>
    ''' <param name="IncludeLinkedTxns"></param>
    ''' <param name="PaidStatus"></param>
    ''' <param name="MaxReturned"></param>
    ''' <param name="errorMsg"></param>
    ''' <returns></returns>
    Public Function GetInvoiceByEntityListIDWithChildren(ListIDWithChildren As String,
                                   Optional IncludeLineItems As Boolean = False,
                                   Optional IncludeLinkedTxns As Boolean = False,
                                   Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                   Optional MaxReturned As Integer = 0,
                                   Optional ByRef errorMsg As String = "") As List(Of Invoice)
        ' The whole body sits in one Try, so a failure at any step (building, sending, walking the
        ' response) ends in the Catch below and the caller gets an empty list, not an exception.
        Try

            '****************************************************
            'Check if connection with QuickBooks exists
            '****************************************************
            If (gConnected = False) Then
                ' errorMsg is ByRef and is only written on failure paths; on success the caller's
                ' variable keeps whatever value it held before the call.
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                ' Returning a new empty list rather than invoiceList leaves the shared field
                ' untouched when there is no connection, because the field is reset only after
                ' this check.
                Return New List(Of Invoice)
            End If

            '****************************************************
            'Initialize Variables
            '****************************************************
            invoiceList = New List(Of Invoice)


            '****************************************************
            'Initialization
            '****************************************************
            Dim attributeValues As New List(Of String)

            ' The status event fires before the cancel check, so a listener sees "Querying
            ' QuickBooks" even when the call is cancelled straight after it.
            RaiseEvent StatusEvent("Querying QuickBooks")


            '****************************************************
            'Check for Cancel
            '****************************************************
            If (gCancel = True) Then
                ' Cancellation is checked before any request is built, so a pending gCancel stops
                ' the call without contacting QuickBooks.
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If


            ' A new builder instance is created for every call, and NewClear runs on it as well,
            ' so no elements left over from an earlier request can end up in this one.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                'Build MaxReturned
                If MaxReturned > 0 Then
                    ' MaxReturned is only written when positive. With the default of 0, or a
                    ' negative value, the element is omitted and QuickBooks applies no limit;
                    ' MaxReturned = 25 adds a MaxReturned element with the value 25.
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                ' The filter is written after MaxReturned and before PaidStatus, IncludeLineItems
                ' and IncludeLinkedTxns. The qbXML schema checks element order, so keep this
                ' sequence when adding elements.
                .OpenAggregateOnly("EntityFilter", "", "", "")
                'Build ListId element
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("EntityFilter") 'EntityFilter


                'Build PaidStatus
                If Not (PaidStatus = qbPaidStatus.All) Then
                    ' qbPaidStatus.All writes no PaidStatus element, which means no filter on paid
                    ' status. Any other value is converted from its enum code to the tag text
                    ' QuickBooks expects through the gEnum lookup for EnumType.qbPaidStatus.
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                'Build IncludeLineItems
                If IncludeLineItems = True Then
                    ' Both flags are sent as "1" only when True. A False value omits the element
                    ' rather than sending a zero, which leaves QuickBooks on its default of not
                    ' returning line items or linked transactions.
                    .CreateElement("IncludeLineItems", "1")
                End If

                'Build IncludeLinkedTxns
                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                ' Closing InvoiceQueryRq finishes the request. NewSendRequest must come after
                ' this, because it sends whatever the builder holds at that moment.
                .EndAggregate("InvoiceQueryRq")

                ' The reply is stored in the shared gResponse. The status and error values read
                ' further down (gStatusCode, gError, gStatusMessage, gStatusSeverity) are read
                ' from shared globals after this send, not from this method's own variables.
                gResponse = .NewSendRequest
            End With
            ' The builder is replaced once the request has been sent, so the sent request does not
            ' stay in gXmlBuilder for whoever uses it next.
            gXmlBuilder = New XMLBLDR

            '****************************************************
            'Check for Cancel
            '****************************************************
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' This second cancel check runs after the round trip. If gCancel was set while
            ' waiting, the response is thrown away and an empty list is returned, even though
            ' QuickBooks has already answered.
            If (gCancel = True) Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ' In VB string comparison Nothing equals "", so a response that was never set is
            ' caught here as well as an empty one. The message is then built from gError and
            ' gStatusMessage.
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

            '****************************************************
            'Gets Attributes
            '****************************************************
            GetAttributes(TableNameQB)


            '****************************************************
            'Parse the response
            '****************************************************
            If gStatusCode = "0" Then
                ' The status properties are copied only on success. On any failure path they keep
                ' the values from the previous call.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                '****************************************************
                'Assigns the parameters
                '****************************************************
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                ' The list returned is the shared invoiceList field that was passed to
                ' WalkInvoiceQueryRs. The next call assigns a new list to the field, so this
                ' reference is not cleared by a later query.
                Return invoiceList
            Else
                ' A non-zero status code means QuickBooks answered but reported an error.
                ' GetAttributes has already run by this point, because it is called before the
                ' status is checked.
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

        Catch ex As Exception
            ' Exception text goes to both errorMsg and ErrorEvent with the same "Invoice table"
            ' prefix, so callers can tell a failure from a genuine empty result only through
            ' errorMsg or the event.
            errorMsg = "Invoice table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Invoice)
        End Try
    End Function

    ''' <summary>
    ''' Get the Data from Quickbooks database for Invoices
    ''' </summary>
    '''<param name="FullNameWithChildren"></param>
    ''' <param name="IncludeLineItems"></param>
    ''' <param name="IncludeLinkedTxns"></param>
    ''' <param name="PaidStatus"></param>
    ''' <param name="MaxReturned"></param>
    ''' <param name="errorMsg"></param>
    ''' <returns></returns>
    Public Function GetInvoiceByEntityFullNameWithChildren(FullNameWithChildren As String,
                                   Optional IncludeLineItems As Boolean = False,
                                   Optional IncludeLinkedTxns As Boolean = False,
                                   Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                   Optional MaxReturned As Integer = 0,
                                   Optional ByRef errorMsg As String = "") As List(Of Invoice)
        ' Same flow as GetInvoiceByEntityListIDWithChildren. The only difference is that
        ' EntityFilter carries FullNameWithChildren, so the entity is matched by name rather than
        ' by ListID.
        Try

            '****************************************************
            'Check if connection with QuickBooks exists
            '****************************************************
            If (gConnected = False) Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If

            '****************************************************
            'Initialize Variables
            '****************************************************
            invoiceList = New List(Of Invoice)


            '****************************************************
            'Initialization
            '****************************************************
            Dim attributeValues As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")


            '****************************************************
            'Check for Cancel
            '****************************************************
            If (gCancel = True) Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If


            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                'Build MaxReturned
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                ' EntityFilter holds exactly one FullNameWithChildren element. There is no list
                ' merging here, unlike the account methods.
                .OpenAggregateOnly("EntityFilter", "", "", "")
                'Build FullName element
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("EntityFilter") 'EntityFilter


                'Build PaidStatus
                If Not (PaidStatus = qbPaidStatus.All) Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                'Build IncludeLineItems
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                'Build IncludeLinkedTxns
                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("InvoiceQueryRq")

                ' As in every method, the reply lands in the shared gResponse, which the checks
                ' below read.
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            '****************************************************
            'Check for Cancel
            '****************************************************
            RaiseEvent StatusEvent("QuickBooks Queried")

            If (gCancel = True) Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ' An empty or unset response returns early, before GetAttributes and before any status
            ' field is copied.
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

            '****************************************************
            'Gets Attributes
            '****************************************************
            GetAttributes(TableNameQB)


            '****************************************************
            'Parse the response
            '****************************************************
            If gStatusCode = "0" Then
                ' On success the three status properties mirror the globals left behind by the
                ' send.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                '****************************************************
                'Assigns the parameters
                '****************************************************
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                ' The caller receives the shared invoiceList reference that was filled through
                ' WalkInvoiceQueryRs.
                Return invoiceList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

        Catch ex As Exception
            ' Exceptions are converted to an empty list plus a message, the same way as in the
            ' entity ListID variant.
            errorMsg = "Invoice table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Invoice)
        End Try
    End Function

#End Region

#Region "Account"
    ''' <summary>
    ''' Get the Data from Quickbooks database for Invoices
    ''' </summary>
    ''' <param name="ListID"></param>
    ''' <param name="ListIDs"></param>
    ''' <param name="IncludeLineItems"></param>
    ''' <param name="IncludeLinkedTxns"></param>
    ''' <param name="PaidStatus"></param>
    ''' <param name="MaxReturned"></param>
    ''' <param name="errorMsg"></param>
    ''' <returns></returns>
    Public Function GetInvoiceByAccountListIDs(ListID As String,
                                   Optional ListIDs As List(Of String) = Nothing,
                                   Optional IncludeLineItems As Boolean = False,
                                   Optional IncludeLinkedTxns As Boolean = False,
                                   Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                   Optional MaxReturned As Integer = 0,
                                   Optional ByRef errorMsg As String = "") As List(Of Invoice)
        ' Lets the caller combine a single ListID with an optional list of ListIDs into one
        ' AccountFilter. Otherwise it follows the same connect, cancel, send, validate and walk
        ' sequence as the entity queries.
        Try

            '****************************************************
            'Check if connection with QuickBooks exists
            '****************************************************
            If (gConnected = False) Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If

            '****************************************************
            'Initialize Variables
            '****************************************************
            invoiceList = New List(Of Invoice)


            '****************************************************
            'Initialization
            '****************************************************
            Dim attributeValues As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")


            '****************************************************
            'Check for Cancel
            '****************************************************
            If (gCancel = True) Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ' values collects every ListID to send. Starting it as an empty list means the loop
            ' below just writes no ListID elements when both inputs are Nothing.
            Dim values As New List(Of String)
            If Not IsNothing(ListIDs) Then
                ' The caller's ListIDs are copied into a new list, so appending ListID below does
                ' not modify the list the caller passed in.
                values = New List(Of String)(ListIDs)
            End If

            If Not IsNothing(ListID) Then
                ' The single ListID is appended after the list entries. For ListIDs = {"A","B"}
                ' and ListID = "C", the ListID elements come out as A, B, C. Duplicates are not
                ' removed: ListID "A" with ListIDs {"A"} sends A twice.
                values.Add(ListID)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                'Build MaxReturned
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                ' AccountFilter is opened whether or not values holds anything, so with no IDs at
                ' all it is written with no children.
                .OpenAggregateOnly("AccountFilter", "", "", "")
                'Build ListId element
                For Each elem As String In values
                    ' One ListID element is written per entry, in the order built above.
                    .CreateElement("ListID", elem)
                Next

                ' The filter sits between MaxReturned and PaidStatus, matching the element order
                ' used by the entity queries.
                .EndAggregate("AccountFilter") 'AccountFilter


                'Build PaidStatus
                If Not (PaidStatus = qbPaidStatus.All) Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                'Build IncludeLineItems
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                'Build IncludeLinkedTxns
                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("InvoiceQueryRq")

                ' Sending stores the reply in gResponse. The builder is then replaced on the next
                ' line, just as in the other methods.
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            '****************************************************
            'Check for Cancel
            '****************************************************
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel requested during the round trip discards the response here.
            If (gCancel = True) Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

            '****************************************************
            'Gets Attributes
            '****************************************************
            GetAttributes(TableNameQB)


            '****************************************************
            'Parse the response
            '****************************************************
            If gStatusCode = "0" Then
                ' Status values are copied only when gStatusCode is "0". Failures leave the
                ' previous values in place.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                '****************************************************
                'Assigns the parameters
                '****************************************************
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                ' The result is the shared invoiceList, filled by WalkInvoiceQueryRs with the
                ' accounts-filtered invoices.
                Return invoiceList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

        Catch ex As Exception
            ' Exception handling matches the other methods: message to errorMsg, ErrorEvent
            ' raised, empty list returned.
            errorMsg = "Invoice table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Invoice)
        End Try
    End Function

    ''' <summary>
    ''' Get the Data from Quickbooks database for Invoices
    ''' </summary>
    ''' <param name="FullName"></param>
    ''' <param name="FullNames"></param>
    ''' <param name="IncludeLineItems"></param>
    ''' <param name="IncludeLinkedTxns"></param>
    ''' <param name="PaidStatus"></param>
    ''' <param name="MaxReturned"></param>
    ''' <param name="errorMsg"></param>
    ''' <returns></returns>
    Public Function GetInvoiceByAccountFullNames(FullName As String,
                                   Optional FullNames As List(Of String) = Nothing,
                                   Optional IncludeLineItems As Boolean = False,
                                   Optional IncludeLinkedTxns As Boolean = False,
                                   Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                   Optional MaxReturned As Integer = 0,
                                   Optional ByRef errorMsg As String = "") As List(Of Invoice)
        ' Mirrors GetInvoiceByAccountListIDs, but builds the AccountFilter from account full names
        ' instead of ListIDs.
        Try

            '****************************************************
            'Check if connection with QuickBooks exists
            '****************************************************
            If (gConnected = False) Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If

            '****************************************************
            'Initialize Variables
            '****************************************************
            invoiceList = New List(Of Invoice)


            '****************************************************
            'Initialization
            '****************************************************
            Dim attributeValues As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")


            '****************************************************
            'Check for Cancel
            '****************************************************
            If (gCancel = True) Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ' Built the same way as the ListID variant: the caller's FullNames are copied and
            ' FullName is appended last. For FullNames = {"X"} and FullName = "Y", the request
            ' gets X then Y.
            Dim values As New List(Of String)
            If Not IsNothing(FullNames) Then
                values = New List(Of String)(FullNames)
            End If

            ' A Nothing FullName is skipped, so passing only FullNames works. Passing neither
            ' produces an AccountFilter with no FullName elements.
            If Not IsNothing(FullName) Then
                values.Add(FullName)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                'Build MaxReturned
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                ' AccountFilter here carries FullName elements only and never mixes in ListID
                ' elements.
                .OpenAggregateOnly("AccountFilter", "", "", "")
                'Build FullName element
                For Each elem As String In values
                    ' Every collected name becomes its own FullName element, in list order.
                    .CreateElement("FullName", elem)
                Next

                .EndAggregate("AccountFilter") 'AccountFilter


                'Build PaidStatus
                If Not (PaidStatus = qbPaidStatus.All) Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                'Build IncludeLineItems
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                'Build IncludeLinkedTxns
                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("InvoiceQueryRq")

                ' The reply goes into the shared gResponse, which the empty-response and status
                ' checks below depend on.
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            '****************************************************
            'Check for Cancel
            '****************************************************
            RaiseEvent StatusEvent("QuickBooks Queried")

            If (gCancel = True) Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ' An empty or Nothing response exits before GetAttributes, reporting gError and
            ' gStatusMessage.
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

            '****************************************************
            'Gets Attributes
            '****************************************************
            GetAttributes(TableNameQB)


            '****************************************************
            'Parse the response
            '****************************************************
            If gStatusCode = "0" Then
                ' Only a zero status code updates the public status properties.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                '****************************************************
                'Assigns the parameters
                '****************************************************
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                Return invoiceList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

        Catch ex As Exception
            ' Exceptions from any step (building the list, sending, walking) end here with an
            ' empty list.
            errorMsg = "Invoice table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Invoice)
        End Try
    End Function

    ''' <summary>
    ''' Get the Data from Quickbooks database for Invoices
    ''' </summary>
    ''' <param name="ListIDWithChildren"></param>
    ''' <param name="IncludeLineItems"></param>
    ''' <param name="IncludeLinkedTxns"></param>
    ''' <param name="PaidStatus"></param>
    ''' <param name="MaxReturned"></param>
    ''' <param name="errorMsg"></param>
    ''' <returns></returns>
    Public Function GetInvoiceByAccountListIDWithChildren(ListIDWithChildren As String,
                                   Optional IncludeLineItems As Boolean = False,
                                   Optional IncludeLinkedTxns As Boolean = False,
                                   Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                   Optional MaxReturned As Integer = 0,
                                   Optional ByRef errorMsg As String = "") As List(Of Invoice)
        ' Account counterpart of GetInvoiceByEntityListIDWithChildren. It sends a single
        ' ListIDWithChildren inside AccountFilter instead of EntityFilter, and runs the same
        ' connection, cancel and status handling as the other methods.
        Try

            '****************************************************
            'Check if connection with QuickBooks exists
            '****************************************************
            If (gConnected = False) Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If

            '****************************************************
            'Initialize Variables
            '****************************************************
            invoiceList = New List(Of Invoice)


            '****************************************************
            'Initialization
            '****************************************************
            Dim attributeValues As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")


            '****************************************************
            'Check for Cancel
            '****************************************************
            If (gCancel = True) Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If


            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                'Build MaxReturned
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                ' Unlike the other two account methods, no values list is built. The one
                ' ListIDWithChildren argument is written directly into the filter.
                .OpenAggregateOnly("AccountFilter", "", "", "")
                'Build ListId element

                .CreateElement("ListIDWithChildren", ListIDWithChildren)

                ' The filter is closed before PaidStatus and the include flags, keeping the same
                ' element order as every other query here.
                .EndAggregate("AccountFilter")


                'Build PaidStatus
                If Not (PaidStatus = qbPaidStatus.All) Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                'Build IncludeLineItems
                If IncludeLineItems = True Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                'Build IncludeLinkedTxns
                If IncludeLinkedTxns = True Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("InvoiceQueryRq")

                ' The response is stored in gResponse, and gXmlBuilder is swapped for a fresh
                ' instance right after.
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            '****************************************************
            'Check for Cancel
            '****************************************************
            RaiseEvent StatusEvent("QuickBooks Queried")

            If (gCancel = True) Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ' An empty response ends the call with an error built from gError and gStatusMessage.
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

            '****************************************************
            'Gets Attributes
            '****************************************************
            GetAttributes(TableNameQB)


            '****************************************************
            'Parse the response
            '****************************************************
            If gStatusCode = "0" Then
                ' The status properties are set from the globals only on this success path.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                '****************************************************
                'Assigns the parameters
                '****************************************************
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                ' Returns the shared invoiceList that WalkInvoiceQueryRs was given. A later call
                ' assigns a new list to the field rather than clearing this one.
                Return invoiceList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

        Catch ex As Exception
            ' Any exception is reported through errorMsg and ErrorEvent, and the caller gets an
            ' empty list.
            errorMsg = "Invoice table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Invoice)
        End Try
    End Function

#End Region


#End Region

End Class
