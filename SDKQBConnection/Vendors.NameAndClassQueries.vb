' Builds VendorQueryRq qbXML requests, sends them to QuickBooks and returns the matching vendors
' as a List(Of Vendor). Each public function uses a different filter: modified-date range, name
' match, name range, class ListIDs or class full names. Each one runs the same sequence. It checks
' gConnected, resets the shared vendorList and checks gCancel, then builds the request in the
' shared gXmlBuilder and stores the reply in gResponse. It checks gCancel again and calls
' GetAttributes before reading gStatusCode. When the status code is "0", the status fields are
' copied onto the class and vendorList is handed to WalkVendorQueryRs and returned; a failure path
' sets errorMsg, raises ErrorEvent and returns a new empty list, while a cancel raises CancelEvent
' only.
Imports Enumerations
Imports SDKDatabase

Partial Public Class Vendors
    'VendorQueryRq

    Public Function GetVendorsByDateRange(ByVal FromModifiedDate As Date, ByVal ToModifiedDate As Date, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Vendor)

        ' Returns vendors modified between the two dates. errorMsg is ByRef, so a caller passing a
        ' variable receives the failure text, and on success the variable is left unchanged. Any
        ' exception raised while building or sending the request is caught below and turned into
        ' an empty list.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                Return New List(Of Vendor)
            End If

            ' Equal dates are rejected as well as reversed ones, so a query with From and To set
            ' to the same moment returns an empty list with this error and sends nothing.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Vendor table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Vendor)
            End If

            ' vendorList is a class field shared by every query here. Assigning a new list leaves
            ' a list returned by an earlier call untouched, but the field no longer points at it.
            vendorList = New List(Of Vendor)

            RaiseEvent StatusEvent("Querying QuickBooks")

            ' Checked before any request is built, so a cancellation set beforehand costs no round
            ' trip; errorMsg is not set on this path.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If

            ' The builder is a shared field, so it is replaced and cleared with NewClear before
            ' use, which keeps content from an earlier request out of this one.
            gXmlBuilder = New XMLBLDR

            'Criteria for selecting transactions using date range
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("VendorQueryRq", "", "", "")
                ' A MaxReturned of 0 (the default) or any negative value leaves the element out,
                ' so the request carries no cap.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                ' Each date is turned into text with ToString and then passed through
                ' QBFormatDate; both bounds are always written in this query.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("VendorQueryRq")

                ' NewSendRequest sends the finished request, and its reply text is kept in
                ' gResponse for the checks that follow.
                gResponse = .NewSendRequest
            End With

            ' Replacing the builder after sending leaves the shared field as a fresh instance
            ' rather than the one holding this request.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' The request has already been sent at this point, so cancelling here discards the
            ' reply; it does not stop the query.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If


            ' An empty reply is treated as a failed send, and the message is built from gError and
            ' gStatusMessage as they stand after the send.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If

            ' Must run before gStatusCode is read, because the status check below depends on what
            ' this call leaves in the shared status fields.
            GetAttributes(TableNameQB)

            'Verify if there was any error in the request
            If gStatusCode = "0" Then
                ' The status fields are copied onto the class only on success, so after a failed
                ' call they still hold the values from the last successful one.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The list passed to WalkVendorQueryRs is the same vendorList object that is
                ' returned on the next line.
                WalkVendorQueryRs(vendorList, "", False, False)
                Return vendorList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If


        Catch ex As Exception
            ' Only ex.Message is reported, both in errorMsg and in the event, so the exception
            ' itself does not reach the caller.
            errorMsg = "Vendor table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Vendor)
        End Try

    End Function

    ''' <summary>
    ''' Returns vendors whose name matches Name under MatchCriterion by using a NameFilter. The
    ''' connection, cancel, send and status steps are the same as in the date-range query.
    ''' </summary>
    Public Function GetVendorByName(ByVal Name As String, ByVal MatchCriterion As qbMatchCriterion,
                               Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Vendor)

        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                Return New List(Of Vendor)
            End If

            vendorList = New List(Of Vendor)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("VendorQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("NameFilter", "", "", "")
                ' The enum value is cast to its integer code and looked up in gEnum's
                ' qbMatchCriterion table, which supplies the tag text written into the request.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(EnumType.qbMatchCriterion).GetEnumXMLtagByCode(CInt(MatchCriterion)))
                ' No empty check is made here, so an empty Name is still passed on as a Name
                ' element.
                .CreateElement("Name", Name)
                .EndAggregate("NameFilter")
                ' Aggregates are closed innermost first, NameFilter before VendorQueryRq, so the
                ' closing order mirrors the opening order.
                .EndAggregate("VendorQueryRq")

                gResponse = .NewSendRequest
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' As in the date-range query, the reply is dropped here but the request has already
            ' gone out.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If


            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If

            GetAttributes(TableNameQB)

            'Verify if there was any error in the request
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkVendorQueryRs(vendorList, "", False, False)
                Return vendorList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If


        Catch ex As Exception
            errorMsg = "Vendor table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Vendor)
        End Try

    End Function

    ''' <summary>
    ''' Returns vendors whose names fall between FromName and ToName using a NameRangeFilter. Either
    ''' bound may be empty, in which case that element is left out.
    ''' </summary>
    Public Function GetVendorByNameRange(ByVal FromName As String, ByVal ToName As String,
                               Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Vendor)

        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                Return New List(Of Vendor)
            End If

            vendorList = New List(Of Vendor)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("VendorQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("NameRangeFilter", "", "", "")
                ' In Visual Basic a Nothing string compares equal to "", so Nothing and empty both
                ' omit the bound. If both bounds are empty, the NameRangeFilter aggregate is sent
                ' with nothing inside it.
                If FromName <> "" Then .CreateElement("FromName", FromName)
                If ToName <> "" Then .CreateElement("ToName", ToName)
                .EndAggregate("NameRangeFilter")
                .EndAggregate("VendorQueryRq")

                gResponse = .NewSendRequest
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If


            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If

            GetAttributes(TableNameQB)

            'Verify if there was any error in the request
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkVendorQueryRs(vendorList, "", False, False)
                Return vendorList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If


        Catch ex As Exception
            errorMsg = "Vendor table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Vendor)
        End Try

    End Function

    ''' <summary>
    ''' Returns vendors filtered by class ListIDs, optionally narrowed by total balance. The single
    ''' ListID and the ListIDs list are merged into one list before the filter is written.
    ''' </summary>
    Public Function GetVendorByClassListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByVal BalanceFilter As qbOperator = Nothing, Optional ByVal Balance As String = "", Optional ByRef errorMsg As String = "") As List(Of Vendor)

        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                Return New List(Of Vendor)
            End If

            vendorList = New List(Of Vendor)
            Dim ArrCodeEmp As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If

            Dim AccountsToQuery As New List(Of String)
            ' AccountsToQuery takes a copy of the ListIDs list, so ListID is added to the end of
            ' the copy, not of the caller's list. If both ListIDs and ListID are Nothing, the
            ' ClassFilter aggregate is written with no ListID inside it.
            If Not IsNothing(ListIDs) Then
                AccountsToQuery = New List(Of String)(ListIDs)
            End If

            ' IsNothing is false for an empty string, so a ListID of "" is still added and written
            ' as an empty ListID element.
            If Not IsNothing(ListID) Then
                AccountsToQuery.Add(ListID)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("VendorQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' One ListID element is written per entry in list order, with ListID last. For
                ' example, ListIDs = {A, B} and ListID = C give the elements A, B, C.
                For Each Account As String In AccountsToQuery
                    .CreateElement("ListID", Account)
                Next Account
                .EndAggregate("ClassFilter")
                ' The balance filter is added only when an operator other than None and a
                ' non-empty Balance are both given. And evaluates both sides, which only costs two
                ' plain comparisons here.
                If BalanceFilter <> qbOperator.None And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    ' The operator enum is turned into its tag text through gEnum in the same way
                    ' MatchCriterion is in the name query.
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(EnumType.qbOperator).GetEnumXMLtagByCode(CInt(BalanceFilter)))
                    ' Decimal.Parse uses the current culture. Text that is not a number throws
                    ' here, and the Catch below turns that into an empty list with an
                    ' ErrorExceptionMessage.
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("VendorQueryRq")

                gResponse = .NewSendRequest
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If


            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If

            GetAttributes(TableNameQB)

            'Verify if there was any error in the request
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkVendorQueryRs(vendorList, "", False, False)
                Return vendorList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If
        Catch ex As Exception
            errorMsg = "Vendor table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Vendor)
        End Try

    End Function

    ''' <summary>
    ''' Works like the ListID class query, but it identifies classes by full name and writes
    ''' FullName elements inside ClassFilter.
    ''' </summary>
    Public Function GetVendorByClassFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByVal BalanceFilter As qbOperator = Nothing, Optional ByVal Balance As String = "", Optional ByRef errorMsg As String = "") As List(Of Vendor)

        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                Return New List(Of Vendor)
            End If

            vendorList = New List(Of Vendor)
            Dim ArrCodeEmp As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If

            Dim AccountsToQuery As New List(Of String)
            ' AccountsToQuery takes a copy of the FullNames list, so FullName is added to the end
            ' of the copy, not of the caller's list. If both are Nothing, the ClassFilter
            ' aggregate is written with no FullName inside it.
            If Not IsNothing(FullNames) Then
                AccountsToQuery = New List(Of String)(FullNames)
            End If

            ' As with ListID, an empty FullName is not Nothing, so it is still added and written
            ' as an empty element.
            If Not IsNothing(FullName) Then
                AccountsToQuery.Add(FullName)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("VendorQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' Entries are written in list order with FullName last. For example, FullNames =
                ' {X, Y} plus FullName Z give X, Y, Z.
                For Each Account As String In AccountsToQuery
                    .CreateElement("FullName", Account)
                Next Account
                .EndAggregate("ClassFilter")
                If BalanceFilter <> qbOperator.None And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(EnumType.qbOperator).GetEnumXMLtagByCode(CInt(BalanceFilter)))
                    ' An unparsable Balance throws here as well and ends in the Catch below, which
                    ' returns an empty list.
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("VendorQueryRq")

                gResponse = .NewSendRequest
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If


            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If

            GetAttributes(TableNameQB)

            'Verify if there was any error in the request
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The status fields were copied just before this walk, so they describe this reply
                ' when the list is returned.
                WalkVendorQueryRs(vendorList, "", False, False)
                Return vendorList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If
        Catch ex As Exception
            errorMsg = "Vendor table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Vendor)
        End Try

    End Function

End Class
