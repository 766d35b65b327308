' Builds and sends item receipt queries to QuickBooks, each public method filtering by one thing:
' a modified-date range, a name match, a name range, a set of class ListIDs or full names, or one
' class ListID with its children. Every method takes the same path. It checks the shared
' gConnected and gCancel flags and writes an ItemReceiptQueryRq aggregate through a new XMLBLDR
' held in the shared gXmlBuilder. It sends that into the shared gResponse and checks cancellation
' again. It then calls GetAttributes and, when gStatusCode is "0", fills the class-level
' itemReceiptList through WalkItemReceiptQueryRs. A failure is reported three ways at once: the
' ByRef errorMsg, an ErrorEvent, and a new empty list returned instead of itemReceiptList.
Partial Public Class ItemReceipts

#Region "Public Variables"
#End Region

#Region "Retrieve methods"
    ''' <summary>
    ''' Returns the receipts whose modification time falls in the given range, or a new empty list
    ''' on any failure. An empty result therefore does not by itself mean nothing matched, so
    ''' callers should look at errorMsg or handle ErrorEvent. errorMsg is written only on failure,
    ''' so a value passed in survives a successful call.
    ''' </summary>
    Public Function GetItemReceiptsByDateRange(FromModifiedDate As Date, ToModifiedDate As Date, _
                                Optional MaxReturned As Integer = 0, _
                                Optional ByRef errorMsg As String = "") As List(Of ItemReceipt)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: No QuickBooks connection was found")
                Return New List(Of ItemReceipt)
            End If

            ' Date.Compare is negative only when From is earlier, so equal dates are refused too.
            ' With From and To both 1 March 10:00, Compare gives 0, the Not makes the test true,
            ' and the method returns before anything is sent.
            If Not Date.Compare(FromModifiedDate, ToModifiedDate) < 0 Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of ItemReceipt)
            End If

            ' A fresh list is assigned to the class-level field on each call and the success path
            ' returns this same instance, so a list handed out by an earlier call is not reused by
            ' this query.
            itemReceiptList = New List(Of ItemReceipt)
            RaiseEvent StatusEvent("Querying QuickBooks")

            ' This check runs before the request is built, so nothing is sent once gCancel is set.
            ' The matching check after the send throws away a reply that arrives after cancelling.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder

                ' NewClear is called on the fresh builder before the first aggregate. Every
                ' element written between OpenAggregateOnly and EndAggregate lands inside
                ' ItemReceiptQueryRq, so the Open and End names must pair up.
                .NewClear()
                .OpenAggregateOnly("ItemReceiptQueryRq", "", "", "")
                ' A MaxReturned of 0 or below leaves the element out entirely. A value of 25
                ' writes a MaxReturned element with the text "25".
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                ' Each Date is first turned into a string by ToString, which follows the current
                ' culture, and that string is handed to QBFormatDate to get the form written into
                ' the request.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemReceiptQueryRq")
                ' NewSendRequest sends the built request, and its reply is stored in the shared
                ' gResponse, which every check below reads.
                gResponse = .NewSendRequest

            End With

            ' The shared builder is replaced with a new instance once the request is sent, so
            ' later code using gXmlBuilder does not start from this request's content.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            ' An empty reply is treated as a failed send. The message is built from the shared
            ' gError and gStatusMessage, whatever they hold at this point.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

            ' GetAttributes runs on the reply before gStatusCode is read, so it must stay ahead of
            ' the status check.
            GetAttributes(TableNameQB)

            ' Only a status code of "0" counts as success. These methods set the public status
            ' properties on this path alone, so after a failed call they still show the previous
            ' query's values.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' WalkItemReceiptQueryRs fills itemReceiptList from the reply, and the list is
                ' returned even if it stays empty.
                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                Return itemReceiptList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

        Catch ex As Exception
            ' Any exception from building, sending or reading the reply ends up here. It is
            ' reported like the other failures, using ex.Message in place of gError.
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try
    End Function

    ''' <summary>
    ''' Queries through a NameFilter holding the match criterion and the name, with the same steps
    ''' after the send as GetItemReceiptsByDateRange. No check is made on Name before sending, so an
    ''' empty Name is still written as an element.
    ''' </summary>
    Public Function GetItemReceiptByName(Name As String,
                                    MatchCriterion As Enumerations.qbMatchCriterion, _
                                    Optional MaxReturned As Integer = 0, _
                                    Optional ByRef errorMsg As String = "") As List(Of ItemReceipt)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: No QuickBooks connection was found")
                Return New List(Of ItemReceipt)
            End If

            ' The class-level list is replaced before the first cancellation check, so a cancelled
            ' call still leaves itemReceiptList as a new empty list.
            itemReceiptList = New List(Of ItemReceipt)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder

                .NewClear()
                .OpenAggregateOnly("ItemReceiptQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("NameFilter", "", "", "")
                ' The criterion is not written as a number: gEnum looks up the qbMatchCriterion
                ' enum type and turns the code into its XML tag text.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                ' Name is written as given, with no trimming or case change here.
                .CreateElement("Name", Name)
                .EndAggregate("NameFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemReceiptQueryRq")
                gResponse = .NewSendRequest

            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel raised while the request was being sent drops the reply here, before any
            ' status or list is set.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

            GetAttributes(TableNameQB)

            ' A failure here leaves StatusCode and the other status properties unchanged, so only
            ' errorMsg and ErrorEvent carry the failure.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                Return itemReceiptList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

        Catch ex As Exception
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try
    End Function

    ''' <summary>
    ''' FromName and ToName are sent as given, an empty one left out. No order check is made on them, unlike the dates in
    ''' GetItemReceiptsByDateRange.
    ''' </summary>
    Public Function GetItemReceiptByNameRange(       FromName As String, _
                                        ToName As String, _
                                        Optional MaxReturned As Integer = 0, _
                                        Optional ByRef errorMsg As String = "") As List(Of ItemReceipt)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: No QuickBooks connection was found")
                Return New List(Of ItemReceipt)
            End If

            ' The steps before and after the send match the other methods. Only the filter
            ' aggregate written below differs.
            itemReceiptList = New List(Of ItemReceipt)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder

                .NewClear()
                .OpenAggregateOnly("ItemReceiptQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("NameRangeFilter", "", "", "")
                ' If both names are empty, the NameRangeFilter aggregate is still opened and
                ' closed, so an empty filter element is sent.
                If FromName <> "" Then .CreateElement("FromName", FromName)
                If ToName <> "" Then .CreateElement("ToName", ToName)
                .EndAggregate("NameRangeFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemReceiptQueryRq")
                gResponse = .NewSendRequest

            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

            ' As in every method here, GetAttributes is called with TableNameQB before gStatusCode
            ' is read.
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                ' The returned list is the class-level field itself. The caller and this class
                ' share that reference until the next query assigns a new one.
                Return itemReceiptList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

        Catch ex As Exception
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try
    End Function

    ''' <summary>
    ''' Each entry in ListIDs becomes its own ListID element inside a single ClassFilter, so a list
    ''' of three IDs writes three elements in the same order.
    ''' </summary>
    Public Function GetItemReceiptByClassListIDs(          ListIDs As List(Of String), _
                                           Optional MaxReturned As Integer = 0, _
                                           Optional ByRef errorMsg As String = "") As List(Of ItemReceipt)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: No QuickBooks connection was found")
                Return New List(Of ItemReceipt)
            End If

            itemReceiptList = New List(Of ItemReceipt)
            Dim statMsg As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder

                .NewClear()
                .OpenAggregateOnly("ItemReceiptQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")

                ' An empty ListIDs writes an empty ClassFilter. If ListIDs is Nothing, For Each
                ' throws, and the Catch turns that into an empty result and an errorMsg.
                ' Duplicates are written as many times as they appear.
                For Each tmp As String In ListIDs
                    .CreateElement("ListID", tmp)
                Next
                .EndAggregate("ClassFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemReceiptQueryRq")
                gResponse = .NewSendRequest

            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                ' Success returns the list filled from the reply. Every other exit above returns a
                ' separate new empty list.
                Return itemReceiptList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

        Catch ex As Exception
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try
    End Function

    ''' <summary>
    ''' Works like GetItemReceiptByClassListIDs, except that each string is written as a FullName
    ''' element instead of a ListID.
    ''' </summary>
    Public Function GetItemReceiptByClassFullNames(          FullNames As List(Of String), _
                                           Optional MaxReturned As Integer = 0, _
                                           Optional ByRef errorMsg As String = "") As List(Of ItemReceipt)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: No QuickBooks connection was found")
                Return New List(Of ItemReceipt)
            End If

            itemReceiptList = New List(Of ItemReceipt)
            Dim statMsg As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder

                .NewClear()
                .OpenAggregateOnly("ItemReceiptQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")

                ' No entry is skipped, so an empty string in FullNames becomes an empty FullName
                ' element, and order follows the list.
                For Each tmp As String In FullNames
                    .CreateElement("FullName", tmp)
                Next
                .EndAggregate("ClassFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemReceiptQueryRq")
                gResponse = .NewSendRequest

            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                ' Like the other failure exits, this one leaves itemReceiptList holding the empty
                ' list assigned at the start of this call.
                Return New List(Of ItemReceipt)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                Return itemReceiptList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

        Catch ex As Exception
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try
    End Function

    ''' <summary>
    ''' Sends a single ListIDWithChildren element in the ClassFilter. Unlike the two class methods
    ''' above, it takes one string, not a list.
    ''' </summary>
    Public Function GetItemReceiptByClassListIDWithChildren(          ListIDWithChildren As String, _
                                           Optional MaxReturned As Integer = 0, _
                                           Optional ByRef errorMsg As String = "") As List(Of ItemReceipt)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: No QuickBooks connection was found")
                Return New List(Of ItemReceipt)
            End If

            itemReceiptList = New List(Of ItemReceipt)
            Dim statMsg As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder

                .NewClear()
                .OpenAggregateOnly("ItemReceiptQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' The value is written even when it is empty, because no check is made before
                ' CreateElement.
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("ClassFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemReceiptQueryRq")
                gResponse = .NewSendRequest

            End With

            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            ' The checks after the send run in the same order as in the other methods: cancel,
            ' then empty reply, then status code.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' On success, the class-level list that was replaced at the start of this call is
                ' filled and returned.
                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                Return itemReceiptList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

        Catch ex As Exception
            ' An exception leaves StatusCode, StatusSeverity and StatusMessage as they were and
            ' returns a list separate from itemReceiptList.
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try
    End Function
#End Region

End Class
