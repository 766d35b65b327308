' Five query methods fetch item sales tax group records from QuickBooks, each with a different
' filter: a modified-date range, a name match, a name range, class ListIDs or class full names.
' Every method follows the same path. It checks the shared connection and cancel flags, builds one
' ItemSalesTaxGroupQueryRq with a fresh XMLBLDR and sends it. It then reads the reply's status
' through GetAttributes and passes the reply to WalkItemSalesTaxGroupQueryRs, which fills the
' shared itemSalesTaxGroupList field that is returned. Error paths set errorMsg, raise ErrorEvent
' and return a new empty list. A cancel raises CancelEvent and returns an empty list without
' setting errorMsg.
Imports System.Collections.Generic
Imports SDKDatabase
Imports Enumerations

Partial Public Class ItemSalesTaxGroups

    'Properties

#Region "QUERIES"

    ''' <summary>
    ''' Get list of records from QuickBooks by date range
    ''' </summary>
    Public Function GetItemSalesTaxGroupsByDateRange(ByVal FromModifiedDate As DateTime, ByVal ToModifiedDate As DateTime,
                                        Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemSalesTaxGroup)

        ' The Catch below turns any exception from building, sending or parsing into errorMsg plus
        ' ErrorEvent and an empty list, so a caller sees a failure as an empty result and must
        ' read errorMsg to tell it apart from zero matches.
        Try

            ' gConnected is shared state set elsewhere; with no session open, nothing is built or
            ' sent.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' Equal dates are rejected as well as reversed ones: From 2 PM and To 2 PM on the same
            ' day returns an empty list with this message, so a usable range needs ToModifiedDate
            ' strictly later.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' The shared field gets a new list before each query, so a list returned by an earlier
            ' call is not emptied by this one; the walker below appends into this instance, and
            ' the same instance is returned.
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is checked before the request is built, so a cancel set during StatusEvent
            ' handling stops the call before anything is sent.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' A new builder per query keeps elements from an earlier request out of this one;
            ' NewClear then resets its buffer before the aggregate is opened.
            gXmlBuilder = New XMLBLDR()

            With gXmlBuilder

                .NewClear()
                .OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "", "", "")
                ' MaxReturned of 0 (the default) or any negative value leaves the element out, so
                ' the request itself sets no cap on the count.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                ' Both dates go through ToString and then QBFormatDate, so the text sent depends
                ' on how QBFormatDate parses the current culture's date string.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                ' OwnerID 0 is sent with every query in this file, after the filter elements.
                .CreateElement("OwnerID", 0)
                .EndAggregate("ItemSalesTaxGroupQueryRq")
                ' The aggregate must be closed before NewSendRequest, which returns the reply
                ' text; an empty string is treated below as a failed send.
                gResponse = .NewSendRequest()

            End With

            ' The builder is replaced once the reply is held in gResponse, so later users of
            ' gXmlBuilder start from an empty one.
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel raised while the query ran discards the reply that was already received.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' On an empty reply, gError and gStatusMessage hold whatever the send left there, and
            ' they form the message.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                GetItemSalesTaxGroupsByDateRange = New List(Of ItemSalesTaxGroup)
                Exit Function
            End If

            ' GetAttributes reads the reply's status into gStatusCode, gStatusSeverity and
            ' gStatusMessage, so it must run before the check below.
            GetAttributes(TableNameQB)

            ' The status is compared as the string "0"; any other code, including one for a
            ' warning, takes the error branch and discards the reply.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The status is copied into the instance properties first, so they describe this
                ' reply when the walker fills the list.
                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)

                Return itemSalesTaxGroupList
            Else
                ' A non-zero status reports gError together with the status message that
                ' GetAttributes read.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTaxGroup)
        End Try

    End Function

    ''' <summary>
    ''' Get list of definite record name or part of a name from QuickBooks
    ''' </summary>
    Public Function GetItemSalesTaxGroupByName(ByVal Name As String, ByVal MatchCriterion As qbMatchCriterion,
                                   Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemSalesTaxGroup)

        Try

            ' As in the date query, no request is built without a connection; this method has no
            ' argument check, so an empty Name is sent as is.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' The shared list is replaced here too; a second call gives a new list and leaves the
            ' first result intact.
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            gXmlBuilder = New XMLBLDR()

            With gXmlBuilder

                .NewClear()
                .OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("NameFilter", "", "", "")
                ' The qbMatchCriterion value is mapped through gEnum to the tag text the request
                ' expects, rather than sent as its numeric code.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                ' Name follows MatchCriterion inside NameFilter; with MaxReturned 5 the request
                ' opens with MaxReturned, then NameFilter, then OwnerID.
                .CreateElement("Name", Name)
                .EndAggregate("NameFilter")
                .CreateElement("OwnerID", 0)
                .EndAggregate("ItemSalesTaxGroupQueryRq")
                gResponse = .NewSendRequest()

            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' Same empty-reply handling as the date query; the result is assigned to the function
            ' name before Exit Function.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                GetItemSalesTaxGroupByName = New List(Of ItemSalesTaxGroup)
                Exit Function
            End If

            GetAttributes(TableNameQB)

            ' Only a "0" status lets the walker run; the status properties are left unchanged on
            ' the error branch.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)

                Return itemSalesTaxGroupList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTaxGroup)
        End Try

    End Function

    ''' <summary>
    ''' Get list of record name range from QuickBooks
    ''' </summary>
    Public Function GetItemSalesTaxGroupByNameRange(ByVal FromName As String, ByVal ToName As String,
                                        Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemSalesTaxGroup)

        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' The list is reset before any early return below, so a cancel still leaves the shared
            ' field holding an empty list.
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            gXmlBuilder = New XMLBLDR()

            With gXmlBuilder

                .NewClear()
                .OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                ' The NameRangeFilter aggregate is always written, so with both names empty it is
                ' sent with no children.
                .OpenAggregateOnly("NameRangeFilter", "", "", "")
                ' An empty end of the range is left out, so that end stays open. Nothing here
                ' checks that FromName sorts before ToName.
                If FromName <> "" Then .CreateElement("FromName", FromName)
                If ToName <> "" Then .CreateElement("ToName", ToName)
                .EndAggregate("NameRangeFilter")
                ' OwnerID comes after NameRangeFilter is closed, at the same level as MaxReturned.
                .CreateElement("OwnerID", 0)
                .EndAggregate("ItemSalesTaxGroupQueryRq")
                gResponse = .NewSendRequest()

            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' Same empty-reply handling as the other queries.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                GetItemSalesTaxGroupByNameRange = New List(Of ItemSalesTaxGroup)
                Exit Function
            End If

            GetAttributes(TableNameQB)

            ' On success the walker fills the field, and that field is returned.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)

                Return itemSalesTaxGroupList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTaxGroup)
        End Try

    End Function

    ''' <summary>
    ''' Get list of records found by listID from QuickBooks
    ''' </summary>
    Public Function GetItemSalesTaxGroupByClassListIDs(ByVal ListIDs As List(Of String),
                                    Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemSalesTaxGroup)

        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' The list is reset before the ListIDs are read, so a Nothing ListIDs raises in the
            ' loop below and reaches the Catch.
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

            Dim arSalesTaxCodesId As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            gXmlBuilder = New XMLBLDR()

            With gXmlBuilder

                .NewClear()
                .OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' Each ListID becomes its own element inside ClassFilter; three IDs give three
                ' ListID elements, and an empty list gives an empty ClassFilter.
                For Each OneID As String In ListIDs
                    .CreateElement("ListID", OneID)
                Next
                .EndAggregate("ClassFilter")
                .CreateElement("OwnerID", 0)
                .EndAggregate("ItemSalesTaxGroupQueryRq")
                gResponse = .NewSendRequest()

            End With

            ' Replacing the builder after the send matches the other queries.
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                GetItemSalesTaxGroupByClassListIDs = New List(Of ItemSalesTaxGroup)
                Exit Function
            End If

            GetAttributes(TableNameQB)

            ' The status properties are set only on success, as in the other methods.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)

                Return itemSalesTaxGroupList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTaxGroup)
        End Try

    End Function

    ''' <summary>
    ''' Get list of records found by full name from QuickBooks
    ''' </summary>
    Public Function GetItemSalesTaxGroupByClassFullNames(ByVal FullNames As List(Of String),
                                        Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemSalesTaxGroup)

        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' As with the ListID query, the list is reset before FullNames is read.
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

            Dim arSalesTaxCodesId As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            gXmlBuilder = New XMLBLDR()

            With gXmlBuilder

                .NewClear()
                .OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' Each full name becomes a FullName element inside ClassFilter, in list order, and
                ' duplicates are sent as given.
                For Each OneID As String In FullNames
                    .CreateElement("FullName", OneID)
                Next
                .EndAggregate("ClassFilter")
                .CreateElement("OwnerID", 0)
                .EndAggregate("ItemSalesTaxGroupQueryRq")
                gResponse = .NewSendRequest()

            End With

            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' An empty reply is reported from gError and gStatusMessage.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                GetItemSalesTaxGroupByClassFullNames = New List(Of ItemSalesTaxGroup)
                Exit Function
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The walker fills itemSalesTaxGroupList, and that instance is returned.
                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)

                Return itemSalesTaxGroupList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If

        Catch ex As Exception
            ' Exception text goes to both errorMsg and ErrorEvent, prefixed with TableNameQB.
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTaxGroup)
        End Try

    End Function

#End Region

End Class
