' Queries QuickBooks for sales orders by account name (including child accounts), by reference
' number match or by reference number range, and deletes a sales order by TxnID. Each query method
' checks the connection and the cancel flag, builds a SalesOrderQueryRq in the shared gXmlBuilder,
' and sends it into gResponse. It then lets GetAttributes load the status globals and hands
' parsing to WalkSalesOrderQueryRs, which fills the class-level salesOrderList. The globals
' gError, gStatusCode and gStatusMessage carry results between these calls, so GetAttributes must
' run before gStatusCode is read. Failures raise ErrorEvent, fill errorMsg and return an empty
' list or False rather than throwing.
Imports Enumerations

Partial Public Class SalesOrders


    ''' <summary>
    ''' MaxReturned defaults to Nothing, which for an Integer is 0, so no limit is sent unless a
    ''' positive value is given. Every failure path returns an empty list, so an empty result only
    ''' means "no matches" when errorMsg is still empty.
    ''' </summary>
    Public Function GetSalesOrderByAccountFullNameWithChildren(FullNameWithChildren As String, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)

        Try

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            ' Each call assigns a fresh list to the shared field, so a list returned by an earlier
            ' call is not emptied by a later one.
            salesOrderList = New List(Of SalesOrder)
            Dim ownerIDList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' This check runs before anything is sent; the one after the reply can only stop
            ' parsing, because the request has already run.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If
            ' Elements are written in call order, so reordering the calls below changes the
            ' element order of the request.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesOrderQueryRq", "", "", "")

                ' A value such as 25 produces a MaxReturned element of 25; zero or negative values
                ' leave the element out.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                '001 OpenAggregateOnly
                .OpenAggregateOnly("AccountFilter", "", "", "")

                ' The account name goes inside AccountFilter as FullNameWithChildren, so the
                ' request filters on that account together with its child accounts.
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("AccountFilter")
                ' All is expressed by leaving the element out. Any other value is
                ' sent as the XML tag that gEnum maps it to.
                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                ' These flags are sent as "1" only when True; leaving them out keeps the reply
                ' free of line items and linked transactions.
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("SalesOrderQueryRq")
                ' NewSendRequest returns the raw reply text, and an empty string is treated as a
                ' failed send below.
                gResponse = .NewSendRequest()
            End With
            ' Replacing the builder after sending leaves no built request in the shared
            ' gXmlBuilder for the next caller.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            ' On an empty reply the message comes from gError and gStatusMessage as the send left
            ' them.
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            'Get attributes status code and severity.
            'If no error process response.
            Module_SDKCore.GetAttributes(TableNameQB)
            ' The status code is compared as text, and "0" means success. StatusCode,
            ' StatusSeverity and StatusMessage are copied only on success, so after a failure they
            ' keep the values of the last successful call.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage


                ' The walker gets no response argument; it fills salesOrderList in place, and that
                ' list is what is returned.
                WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                Return salesOrderList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of SalesOrder)
            End If


        Catch ex As Exception
            ' Any exception during building, sending or parsing ends as an empty list with the
            ' exception message in errorMsg.
            errorMsg = "SalesOrder table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of SalesOrder)
        End Try

    End Function

    ''' <summary>
    ''' Works like the account query, but filters with RefNumberFilter. The match criterion is
    ''' always sent, while PaidStatus is still left out for All.
    ''' </summary>
    Public Function GetSalesOrderByRefNumberMatch(RefNumber As String, MatchCriterion As qbMatchCriterion, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)

        Try

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            salesOrderList = New List(Of SalesOrder)
            Dim ownerIDList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesOrderQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                '001 OpenAggregateOnly
                .OpenAggregateOnly("RefNumberFilter", "", "", "")

                ' The criterion enum is turned into its qbXML tag through gEnum, and RefNumber
                ' follows it inside the same filter aggregate.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                .CreateElement("RefNumber", RefNumber)
                .EndAggregate("RefNumberFilter")
                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("SalesOrderQueryRq")
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            'Get attributes status code and severity.
            'If no error process response.
            Module_SDKCore.GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' As in the other queries, parsing runs only after GetAttributes has reported
                ' status "0".
                WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                Return salesOrderList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of SalesOrder)
            End If


        Catch ex As Exception
            errorMsg = "SalesOrder table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of SalesOrder)
        End Try

    End Function

    ''' <summary>
    ''' Works like the match query, but filters with RefNumberRangeFilter on a lower and an upper
    ''' reference number.
    ''' </summary>
    Public Function GetSalesOrderByRefNumberRange(FromRefNumber As String, ToRefNumber As String, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesOrder)

        Try

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)
            End If

            salesOrderList = New List(Of SalesOrder)
            Dim ownerIDList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesOrderQueryRq", "", "", "")

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                '001 OpenAggregateOnly
                .OpenAggregateOnly("RefNumberRangeFilter", "", "", "")

                ' Neither bound is checked or reordered here; both go to QuickBooks exactly as
                ' passed, including empty strings.
                .CreateElement("FromRefNumber", FromRefNumber)
                .CreateElement("ToRefNumber", ToRefNumber)
                .EndAggregate("RefNumberRangeFilter")
                If PaidStatus <> qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("SalesOrderQueryRq")
                ' The range filter sits after MaxReturned and before PaidStatus and the include
                ' flags, the same layout the other two queries use.
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of SalesOrder)
            End If

            'Get attributes status code and severity.
            'If no error process response.
            Module_SDKCore.GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                Return salesOrderList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of SalesOrder)
            End If


        Catch ex As Exception
            errorMsg = "SalesOrder table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of SalesOrder)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the delete call leaves gError and gResponseQBError empty and
    ''' gStatusCode equal to "0"; every other outcome returns False.
    ''' </summary>
    Public Function DeleteSalesOrderFromQuickBooksByTxnID(TxnID As String, Optional ByRef errorMsg As String = "") As Boolean

        Try

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return False
            End If

            ' gError is cleared first so that an error left over from an earlier call is not
            ' mistaken for a failure of this delete.
            gError = ""
            ' The shared delete routine receives the TxnID and the table name, and its result is
            ' read back only through the globals checked below.
            Module_SDKCore.DeleteTxnRecordFromQB(TxnID, TableNameQB)

            ' A non-empty gError is treated as a failure of the call itself and is checked before
            ' the QuickBooks reply error.
            If gError <> "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return False
            End If

            ' gResponseQBError carries an error reported in the QuickBooks reply, kept apart from
            ' gError.
            If gResponseQBError <> "" Then
                errorMsg = "Error: " + gResponseQBError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " + gResponseQBError + ". StatusMessage: " + gStatusMessage)
                Return False
            End If

            ' With both error strings empty, the status code still has to be "0" before the record
            ' counts as deleted.
            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted.TxnID: " + TxnID)
                Return True
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("SalesOrder table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return False
            End If

        Catch ex As Exception
            ' An exception gives False, raises ErrorEvent and sets errorMsg.
            errorMsg = "SalesOrder table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " + ex.Message)
            Return False
        End Try

    End Function


End Class
