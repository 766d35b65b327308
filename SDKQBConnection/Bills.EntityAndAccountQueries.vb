' Five Bill queries are built here, each asking QuickBooks for bills filtered either by an entity
' or by one or more accounts. Every function takes the same path: it checks the connection and the
' cancel flag, builds a BillQueryRq with the shared gXmlBuilder, sends it into gResponse, checks
' cancel again, then reads the status and, on code "0", fills the billList field through
' WalkBillQueryRs. State passes through module-level globals (gConnected, gCancel, gResponse,
' gError, gStatusCode, gStatusSeverity, gStatusMessage), so the steps must run in this order. No
' failure is thrown to the caller: each ends as a new empty list, a filled errorMsg and an
' ErrorEvent, except cancellation, which raises CancelEvent only.
Imports EDI.Constants
Imports Enumerations
Imports SDKDatabase.Classes
Imports SDKQBConnection.Module_SDKCore


Partial Public Class Bills


#Region "Local Declarations"

#End Region

#Region "Overriden Synch"
#End Region

    ''' <summary>
    ''' Returns bills whose entity matches ListIDWithChildren, sent inside EntityFilter, along with
    ''' that entity's children. On success it returns the billList field itself, not a copy. On
    ''' every other path it returns a new empty list, so an empty result alone does not show whether
    ''' the query failed. errorMsg is written only on failure, so after a success it keeps whatever
    ''' the caller passed in.
    ''' </summary>
    Public Function GetBillByEntityListIDWithChildren(ByVal ListIDWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Bill)
        Try
            Dim SearchCriteria As List(Of String)
            ' The connection is checked before anything else, so with no connection no request is
            ' built and billList is not reset.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            ' billList is the list WalkBillQueryRs appends to. Resetting it here keeps bills from
            ' an earlier call out of this result.
            billList = New List(Of Bill)
            SearchCriteria = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            ' Cancellation is checked once before sending and once after the response arrives. A
            ' cancel raises only CancelEvent, with no ErrorEvent and no errorMsg.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            ' A new builder is created and cleared so that no elements from a previous request end
            ' up in this one.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                ' Elements must be added in the order qbXML defines for BillQueryRq: MaxReturned,
                ' then the filter, then PaidStatus, then the include flags. Moving one of them
                ' makes QuickBooks reject the request.
                .OpenAggregateOnly("BillQueryRq", "", "", "")
                ' A positive value caps the count, for example 50 gives
                ' <MaxReturned>50</MaxReturned>. The default 0, or any negative value, leaves the
                ' element out, so no cap is requested.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("EntityFilter", "", "", "")
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("EntityFilter")
                ' All leaves the element out, which returns paid and unpaid bills alike.
                ' Any other value is sent as the XML tag looked up for its code.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("BillQueryRq")
                ' The whole request goes out in a single call, and whatever text comes back is
                ' stored in gResponse for the checks that follow.
                gResponse = .NewSendRequest()
            End With
            ' The shared builder is replaced right after sending, so the request just sent is not
            ' left in gXmlBuilder for later users.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            ' An empty response counts as failure. The only detail available is gError together
            ' with gStatusMessage.
            If gResponse = "" Then

                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

            ' The status test on the next line reads gStatusCode, so GetAttributes must run on the
            ' response before that test.
            GetAttributes(TableNameQB)

            ' Only the exact string "0" counts as success. Any other code returns an empty list
            ' without walking the response.
            If gStatusCode = "0" Then ' only if no error

                ' These instance properties are updated only on success. After a failure they keep
                ' the values from the last successful query.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The parsed bills are appended to billList, which was emptied at the start of
                ' this call. The same "" and False, False arguments are passed in all five
                ' queries.
                WalkBillQueryRs(billList, "", False, False)

                Return billList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)

            End If


        Catch ex As Exception
            ' The billList field may still hold bills added before the exception. The caller still
            ' gets a new empty list.
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as the ListID version, except the entity is matched by FullNameWithChildren, so
    ''' that name and the names under it select the bills.
    ''' </summary>
    Public Function GetBillByEntityFullNameWithChildren(ByVal FullNameWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Bill)
        Try
            Dim SearchCriteria As List(Of String)
            ' With no connection the function exits here, leaving billList and the status
            ' properties unchanged.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            ' Reset so only this query's bills are returned.
            billList = New List(Of Bill)
            SearchCriteria = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            ' Cancelling before the send means no request reaches QuickBooks.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("BillQueryRq", "", "", "")
                ' MaxReturned must come before EntityFilter for the request to keep qbXML element
                ' order.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' Only the FullNameWithChildren element goes in the filter. No ListID is sent
                ' alongside it.
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("EntityFilter")
                ' The same PaidStatus rule applies as in the ListID entity query.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("BillQueryRq")
                ' The response text replaces whatever gResponse held from any earlier call.
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel set while the request was running discards the response without parsing it.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            If gResponse = "" Then

                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

            ' This must run before the gStatusCode check below.
            GetAttributes(TableNameQB)

            ' A nonzero status returns an empty list even if the response carried bills.
            If gStatusCode = "0" Then ' only if no error

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' billList holds only the bills parsed here.
                WalkBillQueryRs(billList, "", False, False)

                Return billList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)

            End If


        Catch ex As Exception
            ' Exceptions from building, sending or parsing all end here as an empty list.
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)
        End Try

    End Function

    ''' <summary>
    ''' Filters by account ListIDs. The single ListID and the optional ListIDs list are merged and
    ''' each is sent as its own ListID element inside AccountFilter. For example, ListIDs {"A","B"}
    ''' with ListID "C" sends A, B, C in that order. Duplicates are not removed, and if both are
    ''' Nothing the AccountFilter is sent empty.
    ''' </summary>
    Public Function GetBillByAccountListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Bill)
        Try
            Dim SearchCriteria As List(Of String)
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            billList = New List(Of Bill)
            SearchCriteria = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            Dim sListIDs As New List(Of String)
            If Not IsNothing(ListIDs) Then
                ' Copying the caller's list keeps the Add below from changing it.
                sListIDs = New List(Of String)(ListIDs)
            End If

            ' A ListID of Nothing is skipped, so ListIDs can be used on its own.
            If Not IsNothing(ListID) Then
                sListIDs.Add(ListID)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("BillQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' Elements are written in list order, with the single ListID last.
                For Each ID As String In sListIDs
                    .CreateElement("ListID", ID)
                Next
                .EndAggregate("AccountFilter")
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("BillQueryRq")
                ' The request is sent with every collected ListID in one AccountFilter.
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            If gResponse = "" Then

                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

            GetAttributes(TableNameQB)

            ' Success is judged only by a status code of "0".
            If gStatusCode = "0" Then ' only if no error

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The parsed bills are added to the freshly reset billList.
                WalkBillQueryRs(billList, "", False, False)

                Return billList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)

            End If


        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)
        End Try

    End Function

    ''' <summary>
    ''' Works like GetBillByAccountListIDs, but with account full names: FullNames is copied,
    ''' FullName is appended unless it is Nothing, and each entry becomes a FullName element inside
    ''' AccountFilter.
    ''' </summary>
    Public Function GetBillByAccountFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Bill)
        Try
            Dim SearchCriteria As List(Of String)
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            billList = New List(Of Bill)
            SearchCriteria = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            Dim sFullNames As New List(Of String)
            If Not IsNothing(FullNames) Then
                ' The copy leaves the caller's FullNames list untouched.
                sFullNames = New List(Of String)(FullNames)
            End If

            ' FullName is added after the listed names, so it is written last.
            If Not IsNothing(FullName) Then
                sFullNames.Add(FullName)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("BillQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' One FullName element is written per name, and repeated names are sent
                ' repeatedly.
                For Each fName As String In sFullNames
                    .CreateElement("FullName", fName)
                Next
                .EndAggregate("AccountFilter")
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("BillQueryRq")
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            ' An empty response is reported the same way as a nonzero status code.
            If gResponse = "" Then

                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then ' only if no error

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The bills are walked only after a successful status.
                WalkBillQueryRs(billList, "", False, False)

                Return billList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)

            End If


        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)
        End Try

    End Function

    ''' <summary>
    ''' Filters by a single account ListIDWithChildren inside AccountFilter, so bills for that
    ''' account and the accounts under it are returned. Its structure otherwise matches the entity
    ''' ListID query.
    ''' </summary>
    Public Function GetBillByAccountListIDWithChildren(ByVal ListIDWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Bill)
        Try
            Dim SearchCriteria As List(Of String)
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            billList = New List(Of Bill)
            SearchCriteria = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If


            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("BillQueryRq", "", "", "")
                ' MaxReturned is optional but, when present, goes before AccountFilter.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' This sends a single element, with no merging of lists as in the ListIDs variant.
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("AccountFilter")
                ' All leaves PaidStatus out, and any other value is sent as its looked-up XML tag.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("BillQueryRq")
                ' The request is sent and the reply replaces the shared gResponse.
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            If gResponse = "" Then

                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

            ' Status values must be read before they are tested.
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then ' only if no error

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The bills from this response fill billList, which is then returned as is.
                WalkBillQueryRs(billList, "", False, False)

                Return billList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)

            End If


        Catch ex As Exception
            ' Any exception becomes errorMsg plus an ErrorEvent, and the caller gets an empty
            ' list.
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)
        End Try

    End Function

End Class
