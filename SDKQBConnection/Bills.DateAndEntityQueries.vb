' Five query methods build a QuickBooks BillQueryRq request, each with a different filter:
' modified-date range, transaction-date range, date macro, entity ListIDs or entity full names.
' Each one sends the request and turns the reply into a list of Bill objects. They share global
' state: gConnected, gCancel, gXmlBuilder, gResponse, the gStatus and gError values, and the class
' field billList. Every method runs in the same order: connection check, argument check, status
' event and cancel check, build and send, builder reset, second cancel check, then GetAttributes
' and WalkBillQueryRs when the status code is "0". Failures inside the Try set errorMsg, raise
' ErrorEvent and return a new empty list.
Option Strict Off
Imports Enumerations

Partial Public Class Bills

#Region "Public Methods"

    ''' <summary>
    ''' Returns bills whose last-modified time lies between the two dates. The optional filters are
    ''' written into the request only when they differ from their defaults. errorMsg is written only
    ''' on failure paths, so on success it keeps whatever value the caller passed in. An empty
    ''' result can mean no matches or an error, so callers check errorMsg or ErrorEvent to tell them
    ''' apart.
    ''' </summary>
    Public Function GetBillModifiedDateRange(FromModifiedDate As DateTime,
                                            ToModifiedDate As DateTime,
                                    Optional ByVal IncludeLineItems As Boolean = False,
                                    Optional ByVal IncludeLinkedTxns As Boolean = False,
                                    Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                    Optional ByVal MaxReturned As Integer = 0,
                                    Optional ByRef errorMsg As String = "") As List(Of Bill)



        Try
            ' Checked first, so no request is built and no StatusEvent is raised when there is no
            ' connection.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            ' Equal dates are rejected as well as reversed ones, so the range must strictly
            ' increase; From and To both set to the same instant ends here with an empty list.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Bill table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Bill)
            End If

            ' billList is a class field, replaced with a new list so the walk below fills it with
            ' this query's bills only; a list returned by an earlier call is a different object
            ' and is left unchanged.
            billList = New List(Of Bill)
            Dim listOfIDs As New List(Of String)

            ' gCancel is read right after the status event, so a cancellation set by that point
            ' stops the method before any request is sent.
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            ' A new builder is created and then cleared, so nothing from an earlier request can
            ' leak into this one.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                ' Children are written in this order: MaxReturned, the filter aggregate,
                ' PaidStatus, IncludeLineItems, IncludeLinkedTxns; qbXML requests are
                ' order-sensitive, so keep the same order in all five methods.
                .OpenAggregateOnly("BillQueryRq", "", "", "")

                ' Zero, the default, or any negative value leaves MaxReturned out of the request,
                ' so no limit is sent.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                .OpenAggregateOnly("ModifiedDateRangeFilter", "", "", "")
                ' DateTime.ToString uses the current culture's format, so the text handed to
                ' QBFormatDate for conversion follows that culture.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("ModifiedDateRangeFilter")

                ' The default All leaves PaidStatus out of the request; any other value is turned
                ' into its XML tag through the shared enum table for qbPaidStatus.
                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                ' Each flag is sent as "1" only when True; when False the element is left out
                ' rather than sent as "0".
                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("BillQueryRq")
                ' The reply text lands in the global gResponse, which the checks below read.
                gResponse = .NewSendRequest
            End With

            ' The builder is replaced once the request has been sent, so the next user of
            ' gXmlBuilder starts from an empty request.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' The second cancel check comes after the round trip, so a cancellation during the
            ' request throws away the reply and returns an empty list.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            ' An empty reply is a failure; the message is built from gError and gStatusMessage as
            ' they stand after the send.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            Else
                ' gStatusCode is read right after this call; only a status code of "0" leads to
                ' parsing, and any other code returns an empty list with the error text.
                Call GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    ' The instance status properties are updated only on this success path, so
                    ' after a failed call they still hold the values from the last successful
                    ' query.
                    Me.StatusCode = gStatusCode
                    Me.StatusSeverity = gStatusSeverity
                    Me.StatusMessage = gStatusMessage
                    ' WalkBillQueryRs fills billList, the same field reset earlier, and that list
                    ' object is what the caller receives.
                    Call WalkBillQueryRs(billList, "", False, False)
                    Return billList

                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Bill)
                End If
            End If

        Catch ex As Exception
            ' Any exception in the body, including one from building, sending or walking the
            ' reply, is turned into errorMsg plus ErrorEvent instead of reaching the caller.
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)

        End Try
    End Function

    ''' <summary>
    ''' Works like GetBillModifiedDateRange, but filters on the bills' transaction dates through
    ''' TxnDateRangeFilter instead of modification times.
    ''' </summary>
    Public Function GetBillTxnDateRange(FromTxnDate As DateTime,
                                        ToTxnDate As DateTime,
                                        Optional ByVal IncludeLineItems As Boolean = False,
                                        Optional ByVal IncludeLinkedTxns As Boolean = False,
                                        Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                        Optional ByVal MaxReturned As Integer = 0,
                                        Optional ByRef errorMsg As String = "") As List(Of Bill)

        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            ' Equal transaction dates are also rejected, so the From date must be strictly earlier
            ' than the To date.
            If FromTxnDate >= ToTxnDate Then
                ' The wording matches the modified-date method word for word, so callers that
                ' compare errorMsg text see the same string from both methods.
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Bill table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Bill)

            End If

            billList = New List(Of Bill)
            Dim listOfIDs As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("BillQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                ' Same element order as the modified-date request; only the filter aggregate and
                ' its child names differ.
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                ' Both dates go through the same culture-dependent ToString and QBFormatDate step
                ' as in the modified-date method.
                .CreateElement("FromTxnDate", .QBFormatDate(FromTxnDate.ToString))
                .CreateElement("ToTxnDate", .QBFormatDate(ToTxnDate.ToString))
                .EndAggregate("TxnDateRangeFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("BillQueryRq")
                gResponse = .NewSendRequest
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
            Else
                Call GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    Me.StatusCode = gStatusCode
                    Me.StatusSeverity = gStatusSeverity
                    Me.StatusMessage = gStatusMessage
                    ' Parsing and the returned list work exactly as in GetBillModifiedDateRange.
                    Call WalkBillQueryRs(billList, "", False, False)
                    Return billList

                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Bill)
                End If
            End If

        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)

        End Try
    End Function

    ''' <summary>
    ''' Filters bills by a named relative period rather than explicit dates; the period is resolved
    ''' on the QuickBooks side, so there is no From/To comparison to validate here.
    ''' </summary>
    Public Function GetBillTxnDateMacro(DateMacro As qbDateMacro,
                                        Optional ByVal IncludeLineItems As Boolean = False,
                                        Optional ByVal IncludeLinkedTxns As Boolean = False,
                                        Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                        Optional ByVal MaxReturned As Integer = 0,
                                        Optional ByRef errorMsg As String = "") As List(Of Bill)

        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If


            billList = New List(Of Bill)
            Dim listOfIDs As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("BillQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                ' The macro code is turned into its XML tag through the enum table for
                ' qbDateMacro, the same way PaidStatus is mapped. It sits inside
                ' TxnDateRangeFilter, so the period applies to transaction dates.
                .CreateElement("DateMacro", gEnum.GetQBEnumByEnumType(EnumType.qbDateMacro).GetEnumXMLtagByCode(DateMacro))
                .EndAggregate("TxnDateRangeFilter")


                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("BillQueryRq")
                gResponse = .NewSendRequest
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' As in the other methods, a cancellation seen after the send throws the reply away.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            Else
                Call GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    Me.StatusCode = gStatusCode
                    Me.StatusSeverity = gStatusSeverity
                    Me.StatusMessage = gStatusMessage
                    Call WalkBillQueryRs(billList, "", False, False)
                    Return billList

                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Bill)
                End If
            End If

        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)

        End Try
    End Function

    ''' <summary>
    ''' Returns bills whose entity matches any of the given ListIDs, all placed inside one
    ''' EntityFilter.
    ''' </summary>
    Public Function GetBillByEntityListIDs(ListIDs As List(Of String),
                                           Optional ByVal IncludeLineItems As Boolean = False,
                                           Optional ByVal IncludeLinkedTxns As Boolean = False,
                                           Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                           Optional ByVal MaxReturned As Integer = 0,
                                           Optional ByRef errorMsg As String = "") As List(Of Bill)

        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If


            billList = New List(Of Bill)
            Dim listOfIDs As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("BillQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' One ListID element is written per entry, with duplicates kept. An empty list
                ' writes an EntityFilter with no children. A ListIDs of Nothing makes For Each
                ' throw, which ends in the Catch with an empty list.
                For Each Id As String In ListIDs
                    .CreateElement("ListID", Id)
                Next
                .EndAggregate("EntityFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("BillQueryRq")
                gResponse = .NewSendRequest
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
            Else
                Call GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    Me.StatusCode = gStatusCode
                    Me.StatusSeverity = gStatusSeverity
                    Me.StatusMessage = gStatusMessage
                    ' Status handling and parsing match the date-based methods, so a nonzero
                    ' status code returns an empty list.
                    Call WalkBillQueryRs(billList, "", False, False)
                    Return billList

                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Bill)
                End If
            End If

        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)

        End Try
    End Function

    ''' <summary>
    ''' Matches bills by entity full name, taking one FullName plus an optional list of further
    ''' names merged into a single EntityFilter.
    ''' </summary>
    Public Function GetBillByEntityFullNames(FullName As String,
                                            Optional ByVal FullNames As List(Of String) = Nothing,
                                            Optional ByVal IncludeLineItems As Boolean = False,
                                            Optional ByVal IncludeLinkedTxns As Boolean = False,
                                            Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                            Optional ByVal MaxReturned As Integer = 0,
                                            Optional ByRef errorMsg As String = "") As List(Of Bill)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            billList = New List(Of Bill)
            Dim listOfIDs As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            ' The caller's list is copied, so adding FullName below never changes the list that
            ' was passed in.
            Dim FullNamesList As New List(Of String)
            If IsNothing(FullNames) = False Then
                FullNamesList = New List(Of String)(FullNames)
            End If

            ' FullName is appended after the list entries. For example, FullNames {"A","B"} with
            ' FullName "C" writes A, B, C in that order; a FullName of Nothing is skipped.
            If IsNothing(FullName) = False Then
                FullNamesList.Add(FullName)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("BillQueryRq", "", "", "")

                If MaxReturned > 0 Then

                    .CreateElement("MaxReturned", MaxReturned)
                End If

                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' Names are written as given, with duplicates kept; when both FullName and
                ' FullNames are Nothing, the EntityFilter is written with no children.
                For Each name As String In FullNamesList
                    .CreateElement("FullName", name)
                Next
                .EndAggregate("EntityFilter")

                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If

                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                If IncludeLinkedTxns Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If

                .EndAggregate("BillQueryRq")
                gResponse = .NewSendRequest
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' After this point the method behaves exactly like the other four: empty reply,
            ' nonzero status and exceptions all give an empty list and set errorMsg.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            Else
                Call GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    Me.StatusCode = gStatusCode
                    Me.StatusSeverity = gStatusSeverity
                    Me.StatusMessage = gStatusMessage
                    Call WalkBillQueryRs(billList, "", False, False)
                    Return billList

                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Bill)
                End If
            End If

        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)

        End Try
    End Function

#End Region
End Class
