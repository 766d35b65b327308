' Queries QuickBooks for sales-tax items using one of six filters: a modified-date range, a name
' match, a name range, a list of class ListIDs, a list of class full names, or one class ListID
' with its children. Each function checks gConnected, raises StatusEvent and honours gCancel. It
' then builds an ItemSalesTaxQueryRq with the shared gXmlBuilder, sends it and stores the reply in
' gResponse. When GetAttributes leaves gStatusCode at "0", WalkItemSalesTaxQueryRs is given the
' class field itemSalesTaxList, and that field is returned; every other outcome returns a new
' empty list. All six functions read and write the same g-prefixed globals and that field, so
' overlapping calls would overwrite each other's state.
Imports Enumerations

Partial Public Class ItemSalesTaxes

    ''' <summary>
    ''' Returns the list of Item Sales Tax that changed within the date range the user requested.
    ''' </summary>
    ''' <param name="FromModifiedDate">Required. QuickBooks returns Item Sales Tax whose TimeModified property is after or equal to this date.</param>
    ''' <param name="ToModifiedDate">Required. QuickBooks returns Item Sales Taxs whose TimeModified property is before this date.</param>
    ''' <param name="MaxReturned">Optional. Sent only when greater than zero.</param>
    ''' <param name="errorMsg">Optional. Populated in case of error.</param>
    ''' <returns>a list of ItemSalesTax</returns>
    Public Function GetItemSalesTaxsByDateRange(FromModifiedDate As DateTime, ToModifiedDate As DateTime,
                                      Optional ByVal MaxReturned As Integer = 0,
                                      Optional ByRef errorMsg As String = "") As List(Of ItemSalesTax)
        ' The whole body sits in one Try, so an exception from building, sending or walking the
        ' reply ends in the Catch below as an empty list plus errorMsg rather than reaching the
        ' caller.
        Try
            ' Nothing is sent without a connection, and this check runs before the field is reset,
            ' so itemSalesTaxList still holds the previous query's items on this path.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If

            ' Equal dates are rejected as well as reversed ones, so From 10:00 with To 10:00 fails
            ' here. A caller who wants a single instant must widen To.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of ItemSalesTax)
            End If

            ' Each call points the field at a fresh list instead of clearing the old one, so a
            ' list returned by an earlier call keeps its contents. The failure paths below return
            ' a separate empty list, not this field.
            itemSalesTaxList = New List(Of ItemSalesTax)
1:              RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancel is checked twice, once here before any request is built and once after the
            ' reply comes back. Neither cancel path sets errorMsg, so CancelEvent is the only
            ' signal that a call was cancelled.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If
2:              gXmlBuilder = New XMLBLDR
            ' Elements are written in call order: the request aggregate, MaxReturned only when
            ' above zero (50 adds one element; 0 or -1 adds none), both dates, OwnerID and the
            ' closing tag. Each date passes through DateTime.ToString, which formats by the
            ' current culture, before QBFormatDate receives it. After the send, gXmlBuilder is
            ' replaced with a new builder, so the next request starts from a fresh object.
            With gXmlBuilder
3:                  .NewClear()
4:                  .OpenAggregateOnly("ItemSalesTaxQueryRq", "", "", "")
7:                  If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
5:                  .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
6:                  .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
8:                  .CreateElement("OwnerID", "0") 'Required
9:                  .EndAggregate("ItemSalesTaxQueryRq")
10:                 gResponse = .NewSendRequest()
            End With

11:             gXmlBuilder = New XMLBLDR
12:             RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel set while the request was in flight still throws away the reply here, even
            ' when QuickBooks answered successfully.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            ' An empty gResponse leaves nothing to parse, so the message is built from gError and
            ' gStatusMessage instead of from the reply.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If

            ' GetAttributes(TableNameQB) must stay ahead of the status test, because the test
            ' reads gStatusCode straight after it.
            Call GetAttributes(TableNameQB)
            ' Only the exact text "0" counts as success. Any other code, such as "1", takes the
            ' Else branch and returns an empty list without walking the reply.
            If gStatusCode = "0" Then
                ' The public StatusCode, StatusSeverity and StatusMessage are copied only on
                ' success, so after a failed call they still show the values from the last
                ' successful query.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The field is handed to the walker and then returned as the same object, so the
                ' caller receives whatever WalkItemSalesTaxQueryRs put into it.
                Call WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                Return itemSalesTaxList
            Else
                ' errorMsg and the ErrorEvent text differ only by the "ItemSalesTax table:"
                ' prefix, so both should change together if the wording changes.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If
        Catch ex As Exception
            ' This can be reached from any step, including WalkItemSalesTaxQueryRs. Items already
            ' added to the field are not returned here; the caller gets a new empty list and the
            ' exception message.
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTax)
        End Try
    End Function

    ''' <summary>
    ''' Returns the list of Item Sales Taxs by Matching Names. We say 'matching names' - note that the list will also return derivatives of the name string you send.
    ''' </summary>
    ''' <param name="Name">Matching name to search for.</param>
    ''' <param name="MatchCriterion">StartsWith, Contains, or EndsWith.</param>
    ''' <param name="MaxReturned">Optional. Sent only when greater than zero.</param>
    ''' <param name="errorMsg">Optional. Populated in case of error.</param>
    ''' <returns>a list of ItemSalesTax</returns>
    Public Function GetItemSalesTaxByName(Name As String, MatchCriterion As qbMatchCriterion,
                               Optional ByVal MaxReturned As Integer = 0,
                               Optional ByRef errorMsg As String = "") As List(Of ItemSalesTax)
        ' Follows the date query's sequence without a range check, so any Name, including an empty
        ' string, is sent inside NameFilter.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If

            ' The field is reset only after the connection check passes, matching the other
            ' queries.
            itemSalesTaxList = New List(Of ItemSalesTax)
1:              RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If
2:              gXmlBuilder = New XMLBLDR
            ' MatchCriterion is not written as the enum's own text. gEnum fetches the
            ' QBMatchCriterion table, and GetEnumXMLtagByCode maps the enum code to its XML tag. A
            ' positive MaxReturned is written before NameFilter, and OwnerID after it.
            With gXmlBuilder
3:                  .NewClear()
4:                  .OpenAggregateOnly("ItemSalesTaxQueryRq", "", "", "")
9:                  If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
5:                  .OpenAggregateOnly("NameFilter", "", "", "")
6:                  .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(EnumType.QBMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
7:                  .CreateElement("Name", Name)
8:                  .EndAggregate("NameFilter")
10:                 .CreateElement("OwnerID", "0") 'Required
11:                 .EndAggregate("ItemSalesTaxQueryRq")
12:                 gResponse = .NewSendRequest()
            End With

13:             gXmlBuilder = New XMLBLDR
14:             RaiseEvent StatusEvent("QuickBooks Queried")
            ' As in the date query, a cancel seen here discards a reply that has already been
            ' received.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            ' The empty-reply check comes before GetAttributes so that an empty string is never
            ' parsed.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If

            Call GetAttributes(TableNameQB)
            ' Success still depends only on gStatusCode being "0"; a reply whose items were all
            ' filtered out by the name still passes this test.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                Call WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                Return itemSalesTaxList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If
        Catch ex As Exception
            ' The Catch returns a new empty list, so a partly filled itemSalesTaxList is left on
            ' the field but never handed back.
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTax)
        End Try
    End Function

    ''' <summary>
    ''' Returns the list of Item Sales Taxs by Name Range.
    ''' </summary>
    ''' <param name="FromName">First name of the range.</param>
    ''' <param name="ToName">Last name of the range.</param>
    ''' <param name="MaxReturned">Optional. Sent only when greater than zero.</param>
    ''' <param name="errorMsg">Optional. Populated in case of error.</param>
    ''' <returns>a list of ItemSalesTax</returns>
    Public Function GetItemSalesTaxByNameRange(FromName As String, ToName As String,
                                Optional ByVal MaxReturned As Integer = 0,
                                Optional ByRef errorMsg As String = "") As List(Of ItemSalesTax)
        ' Works like the name-match query but sends a NameRangeFilter with optional bounds. For
        ' example, FromName "A" with ToName "" sends only FromName, and two empty names send the
        ' filter with no children.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If

            ' Resetting the field here means a connection failure above leaves the previous
            ' results in place, while any later failure leaves a new empty list in the field.
            itemSalesTaxList = New List(Of ItemSalesTax)
1:              RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If
2:              gXmlBuilder = New XMLBLDR
            ' The two names are not compared here, unlike the date range, and an empty one is
            ' left out. QuickBooks alone decides what a reversed range returns.
            With gXmlBuilder
3:                  .NewClear()
4:                  .OpenAggregateOnly("ItemSalesTaxQueryRq", "", "", "")
9:                  If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
5:                  .OpenAggregateOnly("NameRangeFilter", "", "", "")
6:                  If FromName <> "" Then .CreateElement("FromName", FromName)
7:                  If ToName <> "" Then .CreateElement("ToName", ToName)
8:                  .EndAggregate("NameRangeFilter")
10:                 .CreateElement("OwnerID", "0") 'Required
11:                 .EndAggregate("ItemSalesTaxQueryRq")
12:                 gResponse = .NewSendRequest()
            End With

13:             gXmlBuilder = New XMLBLDR
14:             RaiseEvent StatusEvent("QuickBooks Queried")
            ' A late cancel returns an empty list without setting errorMsg, just as in the other
            ' queries.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            ' When both bounds are empty and QuickBooks sends nothing back, this branch reports it
            ' through gError and gStatusMessage like any other empty reply.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If

            Call GetAttributes(TableNameQB)
            ' The status values are copied before the walk, so they are already updated even if
            ' WalkItemSalesTaxQueryRs then throws.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                Call WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                Return itemSalesTaxList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If
        Catch ex As Exception
            ' The exception text goes into errorMsg without the "table:" colon that the event
            ' message uses.
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTax)
        End Try
    End Function

    ''' <summary>
    ''' Returns the list of Item Sales Taxs filtered by a list of class ListIDs.
    ''' </summary>
    ''' <param name="ListIDs">Class ListIDs to filter by.</param>
    ''' <param name="MaxReturned">Optional. Sent only when greater than zero.</param>
    ''' <param name="errorMsg">Optional. Populated in case of error.</param>
    ''' <returns>a list of ItemSalesTax</returns>
    Public Function GetItemSalesTaxByClassListIDs(ListIDs As List(Of String),
                                       Optional ByVal MaxReturned As Integer = 0,
                                       Optional ByRef errorMsg As String = "") As List(Of ItemSalesTax)
        ' Writes one ListID element inside ClassFilter for each list entry in list order, so
        ' {"A","B"} gives two ListID children. Duplicates are sent as they stand, and an empty
        ' list gives a ClassFilter with no children. A Nothing list makes the For Each throw,
        ' which the Catch turns into an empty result with errorMsg set.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If

            ' The field is reset before the cancel check, so a cancel here still leaves the field
            ' empty.
            itemSalesTaxList = New List(Of ItemSalesTax)
1:              Dim hashList As New List(Of String)
2:              RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If
3:              gXmlBuilder = New XMLBLDR
            With gXmlBuilder
4:                  .NewClear()
5:                  .OpenAggregateOnly("ItemSalesTaxQueryRq", "", "", "")
6:                  If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
7:                  .OpenAggregateOnly("ClassFilter", "", "", "")
8:                  For Each Element In ListIDs
9:                      .CreateElement("ListID", Element)
                Next
10:                 .EndAggregate("ClassFilter")
11:                 .CreateElement("OwnerID", "0") 'Required
12:                 .EndAggregate("ItemSalesTaxQueryRq")
13:                 gResponse = .NewSendRequest()
            End With

14:             gXmlBuilder = New XMLBLDR
15:             RaiseEvent StatusEvent("QuickBooks Queried")
            ' The reply is discarded on cancel before any status is read.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            ' An empty reply, including one caused by a rejected ListID, is reported with the same
            ' text as in the other queries.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If

            Call GetAttributes(TableNameQB)
            ' The same "0" rule applies to the class filter. On success the items for all the
            ' given ListIDs come back together in one list.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                Call WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                Return itemSalesTaxList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If
        Catch ex As Exception
            ' This Catch also handles the Nothing-list case raised by the loop that builds
            ' ClassFilter.
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTax)
        End Try
    End Function

    ''' <summary>
    ''' Returns the list of Item Sales Taxs filtered by a list of class FullNames.
    ''' </summary>
    ''' <param name="FullNames">Class FullNames to filter by.</param>
    ''' <param name="MaxReturned">Optional. Sent only when greater than zero.</param>
    ''' <param name="errorMsg">Optional. Populated in case of error.</param>
    ''' <returns>a list of ItemSalesTax</returns>
    Public Function GetItemSalesTaxByClassFullNames(FullNames As List(Of String),
                                         Optional ByVal MaxReturned As Integer = 0,
                                         Optional ByRef errorMsg As String = "") As List(Of ItemSalesTax)
        ' Identical to the ListID version except that each entry is written as a FullName element.
        ' Neither function mixes ListIDs and full names in one request, and duplicate names are
        ' sent repeatedly.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If

            ' As in the other queries, resetting the field comes after the connection check and
            ' before any request is built.
            itemSalesTaxList = New List(Of ItemSalesTax)
1:              Dim hashList As New List(Of String)
2:              RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If
3:              gXmlBuilder = New XMLBLDR
            With gXmlBuilder
4:                  .NewClear()
5:                  .OpenAggregateOnly("ItemSalesTaxQueryRq", "", "", "")
6:                  If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
7:                  .OpenAggregateOnly("ClassFilter", "", "", "")
8:                  For Each Element In FullNames
9:                      .CreateElement("FullName", Element)
                Next
10:                 .EndAggregate("ClassFilter")
11:                 .CreateElement("OwnerID", "0") 'Required
12:                 .EndAggregate("ItemSalesTaxQueryRq")
13:                 gResponse = .NewSendRequest()
            End With

14:             gXmlBuilder = New XMLBLDR
15:             RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            ' An empty reply is reported before any parsing, with gError and gStatusMessage as the
            ' only detail.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If

            Call GetAttributes(TableNameQB)
            ' The status code is compared as text, so "0" is required exactly.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                Call WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                Return itemSalesTaxList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If
        Catch ex As Exception
            ' Exceptions from the loop over FullNames, such as a Nothing argument, end here with
            ' an empty list.
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTax)
        End Try
    End Function

    ''' <summary>
    ''' Returns the list of Item Sales Taxs filtered by a class ListID including its children.
    ''' </summary>
    ''' <param name="ListIDWithChildren">Class ListID with children.</param>
    ''' <param name="MaxReturned">Optional. Sent only when greater than zero.</param>
    ''' <param name="errorMsg">Optional. Populated in case of error.</param>
    ''' <returns>a list of ItemSalesTax</returns>
    Public Function GetItemSalesTaxByClassListIDWithChildren(ListIDWithChildren As String,
                                                  Optional ByVal MaxReturned As Integer = 0,
                                                  Optional ByRef errorMsg As String = "") As List(Of ItemSalesTax)
        ' Sends one ListIDWithChildren element in ClassFilter instead of a list. The string is
        ' passed unchecked, so an empty ListID is still written into the request.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If

            ' Each query resets the shared field, so this result replaces the one a previous call
            ' left in itemSalesTaxList.
            itemSalesTaxList = New List(Of ItemSalesTax)
1:              Dim hashList As New List(Of String)
2:              RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If
3:              gXmlBuilder = New XMLBLDR
            With gXmlBuilder
4:                  .NewClear()
5:                  .OpenAggregateOnly("ItemSalesTaxQueryRq", "", "", "")
6:                  If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
7:                  .OpenAggregateOnly("ClassFilter", "", "", "")
8:                  .CreateElement("ListIDWithChildren", ListIDWithChildren)
9:                  .EndAggregate("ClassFilter")
10:                 .CreateElement("OwnerID", "0") 'Required
11:                 .EndAggregate("ItemSalesTaxQueryRq")
12:                 gResponse = .NewSendRequest()
            End With

13:             gXmlBuilder = New XMLBLDR
14:             RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel here returns an empty list even when the class tree was found.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            ' The same empty-reply handling as above applies, so a ListID that QuickBooks cannot
            ' use surfaces through gError or the status checks.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If

            Call GetAttributes(TableNameQB)
            ' On "0" the walked list holds items for the class and its children together; nothing
            ' in this function separates them by class.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                Call WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                Return itemSalesTaxList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If
        Catch ex As Exception
            ' As elsewhere, an exception leaves errorMsg holding ex.Message and returns a new
            ' empty list, not the partly filled field.
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTax)
        End Try
    End Function

End Class
