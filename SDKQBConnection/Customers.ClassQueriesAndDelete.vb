' Queries customers assigned to a QuickBooks class, selected either by the class ListID or by its
' full name together with child classes, and deletes a customer by ListID. Each query builds a
' CustomerQueryRq through a new XMLBLDR held in the shared gXmlBuilder and sends it, leaving the
' reply in gResponse. GetAttributes then loads the shared gStatusCode and gStatusMessage, and
' WalkCustomerQueryRs fills the class-level customerList. On no connection, cancellation, an empty
' reply, a nonzero status or an exception, a query returns an empty list instead of throwing, and
' the delete returns False.
Imports Enumerations

Partial Public Class Customers

    ''' <summary>
    ''' Selects customers by class ListID with the ListIDWithChildren filter. MaxReturned of 0 or
    ''' less sends no limit. The balance filter is added only when both BalanceFilter and Balance
    ''' are supplied. errorMsg is set on every failure except cancellation.
    ''' </summary>
    Public Function GetCustomerByClassListIDWithChildren(ByVal ListIDWithChildren As String, Optional ByVal MaxReturned As Integer = 0, Optional ByVal BalanceFilter As qbOperator = qbOperator.None, Optional ByVal Balance As String = "", Optional ByRef errorMsg As String = "") As List(Of Customer)
        Dim ListFullName As List(Of String)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found")
                Return New List(Of Customer)
            End If

            ' customerList is a shared field, not a local. The list returned on success is this
            ' same instance, and the next query in this class replaces it.
            customerList = New List(Of Customer)
            ListFullName = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is checked before the request is built, so a pending cancel sends
            ' nothing to QuickBooks.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("CustomerQueryRq", "", "", "")
                ' With the default of 0, the element is omitted and the result count is not
                ' capped. With 50, the request carries MaxReturned 50.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("ClassFilter")
                ' Both conditions must hold. An operator with Balance "" adds no filter, and
                ' neither does Balance "100" with qbOperator.None.
                If BalanceFilter <> qbOperator.None And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    ' The qbOperator code is turned into the XML tag text that QuickBooks expects,
                    ' using the enum table kept in gEnum.
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbOperator).GetEnumXMLtagByCode(BalanceFilter))
                    ' Decimal.Parse throws on text such as "abc". The Catch below turns that into
                    ' an empty list and an exception message.
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("CustomerQueryRq")
                ' NewSendRequest returns the response XML. An empty string means the send failed,
                ' and the reason is left in gError.
                gResponse = .NewSendRequest
            End With
            ' A fresh builder is assigned after sending, so the next request built through
            ' gXmlBuilder does not start from this request's content.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel that arrives while the request is in flight throws away the response, even
            ' a successful one.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If

            ' This reads the status attributes of the response into gStatusCode, gStatusSeverity
            ' and gStatusMessage. The check below relies on those values.
            GetAttributes(TableNameQB)
            ' Status code "0" is success. Only then are the status values copied into this
            ' object's properties and the response walked into customerList.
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
    ''' Works like the ListID query above, but selects by class full name through the
    ''' FullNameWithChildren filter. It has the same MaxReturned, balance-filter and failure
    ''' behaviour.
    ''' </summary>
    Public Function GetCustomerByClassFullNameWithChildren(ByVal FullNameWithChildren As String, Optional ByVal MaxReturned As Integer = 0, Optional ByVal BalanceFilter As qbOperator = qbOperator.None, Optional ByVal Balance As String = "", Optional ByRef errorMsg As String = "") As List(Of Customer)
        Dim ListFullName As List(Of String)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found")
                Return New List(Of Customer)
            End If

            customerList = New List(Of Customer)
            ListFullName = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("CustomerQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("ClassFilter")
                If BalanceFilter <> qbOperator.None And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbOperator).GetEnumXMLtagByCode(BalanceFilter))
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("CustomerQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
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

        Catch ex As Exception
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Customer)
        End Try

    End Function
    ''' <summary>
    ''' Returns True only when the delete reports status code "0". Every failure sets errorMsg and
    ''' raises ErrorEvent.
    ''' </summary>
    Public Function DeleteCustomerFromQuickBooksByListID(ByVal ListID As String, Optional ByRef errorMsg As String = "") As Boolean
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found")
                Return False
            End If
            ' Clearing gError first keeps an error left over from an earlier call from being read
            ' as a failure of this delete.
            gError = ""
            ' DeleteListRecordFromQB reports its outcome only through the shared gError,
            ' gResponseQBError and gStatusCode, which the checks below inspect in that order.
            DeleteListRecordFromQB(ListID, TableNameQB)
            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            ' An error text from the QuickBooks reply is checked separately from gError, so a
            ' delete that was sent but rejected still returns False.
            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted." & "ListID: " & ListID)
                Return True
            Else
                ' gError is empty on this path because of the earlier check, so this message
                ' carries mainly the status message.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

        Catch ex As Exception
            ' An exception sets errorMsg, raises ErrorEvent and returns False.
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try

    End Function

End Class
