' Queries QuickBooks for customer records by modification-date window, by name match, by name
' range, or by class ListIDs or class full names, each optionally narrowed by a total-balance
' comparison and a result cap. Every query follows the same path: check gConnected and gCancel,
' build a CustomerQueryRq request in gXmlBuilder, send it into gResponse, call GetAttributes,
' then, when gStatusCode is "0", fill the customerList field through WalkCustomerQueryRs. Failures
' never reach the caller as exceptions; they set errorMsg, raise ErrorEvent and return a new empty
' list, and cancellation raises CancelEvent and also returns an empty list. The builder, response
' and status values sit in fields that every query overwrites, so two queries running at once
' would clobber each other's state.
Imports Enumerations

Partial Public Class Customers
    ''' <summary>
    ''' Copied from gStatusSeverity only when a query returns status "0"; a failed or cancelled
    ''' query leaves the previous value in place, so after a failure this still describes the last
    ''' successful query.
    ''' </summary>
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""

    ''' <summary>
    ''' Returns customers modified inside the given window. A MaxReturned of 0 or less sends no cap.
    ''' The balance filter is sent only when BalanceFilter is not the enum's zero value and Balance
    ''' is non-empty. Balance must parse as a Decimal; otherwise the exception is caught and an
    ''' empty list comes back with errorMsg set.
    ''' </summary>
    Public Function GetCustomersByDateRange(ByVal FromModifiedDate As DateTime, ByVal ToModifiedDate As DateTime, Optional ByVal MaxReturned As Integer = 0, Optional ByVal BalanceFilter As qbOperator = Nothing, Optional ByVal Balance As String = "", Optional ByRef errorMsg As String = "") As List(Of Customer)
        Try 'to catch any exceptions that would impact the operation
            ' Checked first so that no request is built without a connection; errorMsg is ByRef,
            ' so a caller that passes a variable receives the reason.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found")
                Return New List(Of Customer)
            End If

            ' Equal values are rejected too: setting From and To to the same instant fails here,
            ' so a valid window must span at least one tick.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Customer table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Customer)
            End If

            ' A new list is assigned on every call rather than the old one being cleared, so a
            ' list returned by an earlier call is not changed when this query fills the field.
            customerList = New List(Of Customer) 'initialize the list
            RaiseEvent StatusEvent("Querying QuickBooks")

            ' This is the first of two cancel checks; it stops before the request is sent, and the
            ' later check discards a response that has already arrived.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If

            'START request building
            gXmlBuilder = New XMLBLDR()
            ' The builder is freshly created just above and cleared here; elements are emitted in
            ' call order, so the request carries MaxReturned, then the dates, then
            ' TotalBalanceFilter.
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("CustomerQueryRq", "", "", "")
                ' Only positive values add the element; the default 0 leaves MaxReturned out of
                ' the request entirely.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                ' The DateTime reaches QBFormatDate as its default ToString text, so what the
                ' formatter receives depends on the current culture's date format.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                ' Comparing an enum to Nothing compares it to zero, so an operator whose enum
                ' value is 0 counts as no filter, as does an empty Balance.
                If BalanceFilter <> Nothing And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    ' The operator code is turned into its XML tag through the qbOperator table
                    ' held by gEnum.
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(EnumType.qbOperator).GetEnumXMLtagByCode(BalanceFilter))
                    ' Decimal.Parse follows the current culture, so "1234.50" gives 1234.50 where
                    ' the period is the decimal separator; text that does not parse throws, and
                    ' the Catch turns that into an empty result.
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("CustomerQueryRq")
                ' The finished request is sent, and the raw response text is stored in gResponse
                ' for the checks below.
                gResponse = .NewSendRequest
            End With
            'END request building
            gXmlBuilder = New XMLBLDR() 'Reinitialize the XMLBuilder

            'START walking the response
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel raised while the request was running discards the response even if it
            ' succeeded.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If

            ' An empty response means nothing came back from the send, so gError and
            ' gStatusMessage are the only details available for the message.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If
            ' This call runs on the response before gStatusCode is tested below; keep it ahead of
            ' that check when editing.
            GetAttributes(TableNameQB)

            ' Only status "0" counts as success; any other code returns an empty list and leaves
            ' the public status fields unchanged.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The parsed customers are added to the customerList field, and that same list
                ' object is returned, not a copy.
                WalkCustomerQueryRs(customerList, "", False, False)

                Return customerList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If
            'END walking the Response

        Catch ex As Exception
            ' Any exception ends here, whether from Decimal.Parse, the builder or the walker; the
            ' caller sees only ex.Message, through errorMsg and ErrorEvent.
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Customer)
        End Try
    End Function

    ''' <summary>
    ''' Matches customers by Name using MatchCriterion, whose code is mapped to its XML tag through
    ''' gEnum. Name is written exactly as given, even when empty, and the balance and cap rules are
    ''' the same as in the date query.
    ''' </summary>
    Public Function GetCustomerByName(ByVal Name As String, ByVal MatchCriterion As qbMatchCriterion, Optional ByVal MaxReturned As Integer = 0, Optional ByVal BalanceFilter As qbOperator = Nothing, Optional ByVal Balance As String = "", Optional ByRef errorMsg As String = "") As List(Of Customer)
        Try 'to catch any exceptions that would impact the operation
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found")
                Return New List(Of Customer)
            End If

            customerList = New List(Of Customer) 'initialize the list
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If

            'START request building
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("CustomerQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                ' NameFilter is always written, so this request always carries both MatchCriterion
                ' and Name inside it.
                .OpenAggregateOnly("NameFilter", "", "", "")
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                .CreateElement("Name", Name)
                .EndAggregate("NameFilter")
                ' TotalBalanceFilter is placed after NameFilter, which keeps the same element
                ' order as the other queries.
                If BalanceFilter <> Nothing And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(EnumType.qbOperator).GetEnumXMLtagByCode(BalanceFilter))
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("CustomerQueryRq")
                gResponse = .NewSendRequest
            End With
            'END request building
            gXmlBuilder = New XMLBLDR() 'Reinitialize the XMLBuilder

            'START walking the response
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' The same late cancel check as in the date query, so a response received after
            ' cancellation is dropped.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkCustomerQueryRs(customerList, "", False, False)

                Return customerList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If

        Catch ex As Exception
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Customer)
        End Try
    End Function

    ''' <summary>
    ''' Returns customers whose names fall between FromName and ToName. A bound that is empty is
    ''' left out of the request; with both empty, the request still carries an empty NameRangeFilter
    ''' aggregate.
    ''' </summary>
    Public Function GetCustomerByNameRange(ByVal FromName As String, ByVal ToName As String, Optional ByVal MaxReturned As Integer = 0, Optional ByVal BalanceFilter As qbOperator = Nothing, Optional ByVal Balance As String = "", Optional ByRef errorMsg As String = "") As List(Of Customer)
        Try 'to catch any exceptions that would impact the operation
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found")
                Return New List(Of Customer)
            End If

            customerList = New List(Of Customer) 'initialize the list
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If

            'START request building
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("CustomerQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("NameRangeFilter", "", "", "")
                ' In Visual Basic a Nothing string compares equal to "", so a Nothing bound is
                ' omitted just like an empty one; for example, FromName "A" with ToName "" yields
                ' only a FromName element.
                If FromName <> "" Then .CreateElement("FromName", FromName)
                If ToName <> "" Then .CreateElement("ToName", ToName)
                .EndAggregate("NameRangeFilter")
                If BalanceFilter <> Nothing And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(EnumType.qbOperator).GetEnumXMLtagByCode(BalanceFilter))
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("CustomerQueryRq")
                gResponse = .NewSendRequest
            End With
            'END request building
            gXmlBuilder = New XMLBLDR() 'Reinitialize the XMLBuilder

            'START walking the response
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel here discards whatever range result came back.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If
            GetAttributes(TableNameQB)


            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkCustomerQueryRs(customerList, "", False, False)

                Return customerList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If
            'END walking the Response

        Catch ex As Exception
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Customer)
        End Try
    End Function

    ''' <summary>
    ''' Returns customers whose class matches any of the given ListIDs. When ListIDs is supplied it
    ''' is copied, and ListID is appended after its entries, so ListIDs {"X","Y"} with ListID "Z"
    ''' sends three ListID elements in that order.
    ''' </summary>
    Public Function GetCustomerByClassListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByVal BalanceFilter As qbOperator = Nothing, Optional ByVal Balance As String = "", Optional ByRef errorMsg As String = "") As List(Of Customer)
        Try 'to catch any exceptions that would impact the operation
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found")
                Return New List(Of Customer)
            End If
            customerList = New List(Of Customer) 'initialize the list


            Dim ListIDCounter As List(Of String) = New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If

            Dim tmpListIDs As List(Of String) = New List(Of String)

            ' When ListIDs is given, tmpListIDs is a copy of it, so the next line does not
            ' change the caller's list.
            If Not IsNothing(ListIDs) Then tmpListIDs = New List(Of String)(ListIDs)
            ' Only Nothing is skipped; an empty string is still appended and sent as an empty
            ' ListID element. With both arguments Nothing, ClassFilter is written with no
            ' children.
            If Not IsNothing(ListID) Then tmpListIDs.Add(ListID)


            'START request building
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("CustomerQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' One ListID element is written per entry, in list order, with duplicates written
                ' as given.
                For Each item As String In tmpListIDs
                    .CreateElement("ListID", item)
                Next
                .EndAggregate("ClassFilter")
                If BalanceFilter <> Nothing And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(EnumType.qbOperator).GetEnumXMLtagByCode(BalanceFilter))
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("CustomerQueryRq")
                gResponse = .NewSendRequest
            End With
            'END request building
            gXmlBuilder = New XMLBLDR() 'Reinitialize the XMLBuilder

            'START walking the response
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If
            GetAttributes(TableNameQB)

            ' On success the live customerList field is returned; a later query assigns a new list
            ' to that field, so this returned list stays as it is.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkCustomerQueryRs(customerList, "", False, False)
                Return customerList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If
            'END walking the Response

        Catch ex As Exception
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Customer)
        End Try
    End Function

    ''' <summary>
    ''' Works like GetCustomerByClassListIDs but identifies classes by full name: FullNames is
    ''' copied, FullName is appended last unless it is Nothing, and each entry becomes a FullName
    ''' element inside ClassFilter.
    ''' </summary>
    Public Function GetCustomerByClassFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByVal BalanceFilter As qbOperator = Nothing, Optional ByVal Balance As String = "", Optional ByRef errorMsg As String = "") As List(Of Customer)
        Try 'to catch any exceptions that would impact the operation
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found")
                Return New List(Of Customer)
            End If
            customerList = New List(Of Customer) 'initialize the list


            Dim fullNameCounter As List(Of String) = New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If

            Dim tmpFullNames As List(Of String) = New List(Of String)

            ' When FullNames is given, tmpFullNames is a copy of it, so the next line does not
            ' change the caller's list.
            If Not IsNothing(FullNames) Then tmpFullNames = New List(Of String)(FullNames)
            ' An empty FullName is still added and sent; only Nothing is skipped.
            If Not IsNothing(FullName) Then tmpFullNames.Add(FullName)


            'START request building
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("CustomerQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' Entries are written in order, one FullName element each, with duplicates left
                ' in.
                For Each item As String In tmpFullNames
                    .CreateElement("FullName", item)
                Next
                .EndAggregate("ClassFilter")
                ' The balance filter follows ClassFilter, matching the element order used by the
                ' other queries.
                If BalanceFilter <> Nothing And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(EnumType.qbOperator).GetEnumXMLtagByCode(BalanceFilter))
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("CustomerQueryRq")
                gResponse = .NewSendRequest
            End With
            'END request building
            gXmlBuilder = New XMLBLDR() 'Reinitialize the XMLBuilder

            'START walking the response
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkCustomerQueryRs(customerList, "", False, False)
                Return customerList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If
            'END walking the Response

        Catch ex As Exception
            ' As in every query here, the exception does not propagate; an empty list together
            ' with errorMsg is the only signal of failure.
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Customer)
        End Try
    End Function

End Class
