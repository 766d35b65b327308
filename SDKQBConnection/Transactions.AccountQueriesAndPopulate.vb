' Loads QuickBooks transactions in two ways: four query functions that filter by account, and
' Populate, which copies the whole transaction table into the database. Each query function builds
' one TransactionQueryRq in the shared gXmlBuilder, sends it, stores the reply in gResponse and
' runs GetAttributes on it before reading gStatusCode. Only after that does it run
' WalkTransactionQueryRs to fill the class-level transactionList. Populate first asks for a record
' count and then either hands off to block population or sends one full request and writes the
' result to the database. All five functions check the shared gConnected or gCancel flags between
' steps and report failures through events or the log rather than by throwing.
Imports Enumerations

Partial Public Class Transactions

    'QuickBooks events.

    Public Function GetTransactionByAccountListIDs(
                     ListID As String,
           Optional ListIDs As List(Of String) = Nothing,
           Optional TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
           Optional MaxReturned As Integer = 0,
           Optional ByRef errorMsg As String = ""
           ) As List(Of Transaction)

        ' No failure path throws to the caller. Each one returns a new empty list, sets the ByRef
        ' errorMsg and raises ErrorEvent, so an empty list alone does not tell "no matches" apart
        ' from "failed".
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            ' transactionList is a class-level field and is reset here so an earlier query's rows
            ' never appear in this result. On success the caller gets this same list object, which
            ' the next query call replaces.
            transactionList = New List(Of Transaction)
            Dim TransactionsChunkList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is checked before anything is sent, so a cancelled run makes no request
            ' at all.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If
            Dim newListID = New List(Of String)
            ' The caller's list is copied rather than used directly, so the Add below never
            ' changes it. For example, ListIDs {"A","B"} plus ListID "C" gives a filter of A, B, C
            ' in that order. If both are Nothing, the filter aggregate is written with no ListID
            ' elements.
            If Not IsNothing(ListIDs) Then newListID = New List(Of String)(ListIDs)
            If Not IsNothing(ListID) Then newListID.Add(ListID)
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")
                ' The default of 0, or any negative value, writes no MaxReturned element, so no
                ' limit is put in the request.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("TransactionAccountFilter", "", "", "")
                ' Each ID becomes its own sibling ListID element inside the one
                ' TransactionAccountFilter aggregate.
                For Each ID In newListID
                    .CreateElement("ListID", ID)
                Next
                .EndAggregate("TransactionAccountFilter")
                ' All is handled by leaving the paid-status element out. Any other value is turned
                ' into its XML tag by looking up the enum's integer code in the
                ' qbTransactionPaidStatus table held by gEnum.
                If TransactionPaidStatus <> qbTransactionPaidStatus.All Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(CInt(TransactionPaidStatus)))
                End If
                .EndAggregate("TransactionQueryRq")
                ' The reply is kept in the shared gResponse, which the empty-response check and
                ' GetAttributes below both read.
                gResponse = .NewSendRequest()
            End With

            ' A fresh builder is installed after sending, so later code that uses gXmlBuilder does
            ' not start from this request's content.
            gXmlBuilder = New XMLBLDR()

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A second cancel check runs after the round trip. A cancel here throws away a
            ' response that was already received.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If
            ' An empty reply counts as failure, and the message is built from the shared gError
            ' and gStatusMessage values.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

            ' gStatusCode is read only after this call on the response, so this step has to stay
            ' ahead of the status check.
            GetAttributes(TableNameQB)

            ' StatusCode, StatusSeverity and StatusMessage are copied only on success. On the
            ' error branch they keep whatever values an earlier call left.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The walk appends into transactionList in place. The function then returns that
                ' same filled list.
                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

        Catch ex As Exception
            ' Any exception gives the same empty-list result, with the exception text placed in
            ' errorMsg and in the raised event.
            errorMsg = "Transaction table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Transaction)
        End Try
    End Function


    Public Function GetTransactionByAccountFullNames(
                         FullName As String,
           Optional FullNames As List(Of String) = Nothing,
           Optional TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
           Optional MaxReturned As Integer = 0,
           Optional ByRef errorMsg As String = ""
           ) As List(Of Transaction)

        ' Follows the ListID version step for step. The only difference is that accounts are
        ' matched by full name.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            transactionList = New List(Of Transaction)
            Dim TransactionsChunkList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If
            Dim newFullNames = New List(Of String)
            ' As with the ListID version, the caller's list is copied, and the single FullName is
            ' appended after any names from FullNames.
            If Not IsNothing(FullNames) Then newFullNames = New List(Of String)(FullNames)
            If Not IsNothing(FullName) Then newFullNames.Add(FullName)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("TransactionAccountFilter", "", "", "")
                ' ID holds a full name here, and each one is written as its own FullName element
                ' inside the filter.
                For Each ID In newFullNames
                    .CreateElement("FullName", ID)
                Next
                .EndAggregate("TransactionAccountFilter")
                If TransactionPaidStatus <> qbTransactionPaidStatus.All Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(CInt(TransactionPaidStatus)))
                End If
                .EndAggregate("TransactionQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

        Catch ex As Exception
            errorMsg = "Transaction table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Transaction)
        End Try
    End Function


    Public Function GetTransactionByAccountListIDWithChildren(
                    ListIDWithChildren As String,
          Optional TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
          Optional MaxReturned As Integer = 0,
          Optional ByRef errorMsg As String = ""
          ) As List(Of Transaction)

        ' Takes a single account and sends it as ListIDWithChildren, so there is no list merging.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If


            transactionList = New List(Of Transaction)
            Dim TransactionsChunkList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If


            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("TransactionAccountFilter", "", "", "")
                ' The value is written as given, with no Nothing check, unlike the list-based
                ' variants.
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("TransactionAccountFilter")
                If TransactionPaidStatus <> qbTransactionPaidStatus.All Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(CInt(TransactionPaidStatus)))
                End If
                .EndAggregate("TransactionQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

        Catch ex As Exception
            errorMsg = "Transaction table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Transaction)
        End Try
    End Function

    Public Function GetTransactionByAccountFullNameWithChildren(
                    FullNameWithChildren As String,
          Optional TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
          Optional MaxReturned As Integer = 0,
          Optional ByRef errorMsg As String = ""
          ) As List(Of Transaction)

        ' Same flow as the ListID-with-children query, but the account is given by full name.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If


            transactionList = New List(Of Transaction)
            Dim TransactionsChunkList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("TransactionAccountFilter", "", "", "")
                ' A single FullNameWithChildren element, written without a Nothing check.
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("TransactionAccountFilter")
                If TransactionPaidStatus <> qbTransactionPaidStatus.All Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(CInt(TransactionPaidStatus)))
                End If
                .EndAggregate("TransactionQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR()

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

        Catch ex As Exception
            errorMsg = "Transaction table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Transaction)
        End Try
    End Function


    ''' <summary>
    ''' Returns True only after records have been written to the database. Cancellation, a missing
    ''' connection, an empty response, a non-zero status, a zero count and exceptions all return
    ''' False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Transaction Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Transaction Table.")
            ' The progress counter is reset before any work, and transactionList is cleared so
            ' rows from earlier queries are not written.
            gRecordSent = 0
            transactionList = New List(Of Transaction)
            Dim TransactionChunkList As List(Of Transaction)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The record count comes back as text in gRetCount. A count of "0" skips all loading
            ' and goes straight to the status-message check at the end.
            GetRecordCount(TableNameQB, qbTableName.Transaction)
            If gRetCount <> "0" Then

                'If the amount of records is more than the maximum amount per pass, populate in blocks.
                If Integer.TryParse(gRetCount, gTotalRecord) Then
                    If gTotalRecord > gTask.AmountRecordsPerQuery Then
                        ' The block routines produce this function's result directly, so none of
                        ' the single-request code below runs for large tables.
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If ' Multi-threading.
                    End If
                End If

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Sends one request for the whole table. The reply lands in gResponse just as it
                ' does for the query functions.
                SendRequestToQB(TableNameQB, qbTableName.Transaction)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty response is logged as an error here and does not fall through to the
                ' status-message check.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Transaction: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)
                ' A non-zero status leaves this block and ends at the final message check, which
                ' logs a warning or an error.
                If gStatusCode = "0" Then
                    ' Tracing happens before the walk, while gResponse still holds the raw reply.
                    TracePopulateSave(TableNameQB, "")
                    WalkTransactionQueryRs(transactionList, "")
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' AppendStartQuery runs before the connection is opened, and its partner
                    ' AppendEndQuery runs only on the fully successful path.
                    AppendStartQuery(TableNameDB)

                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating Transaction Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' "del" clears the target first. It either recreates the table from scratch or
                    ' deletes the existing rows, depending on gCreateTablesFromScratch. Any other
                    ' gAppendData value appends to what is already there.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' The total is reset to the number of rows actually walked, not the earlier
                    ' reported count, so progress is measured against the rows being sent.
                    gTotalRecord = transactionList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(transactionList)
                    ' Cancelling during the send returns False without running AppendEndQuery.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' An exact match on this status text separates an empty or unsupported table, logged
            ' as a warning, from a real error. Both still return False, and this check is also
            ' reached when the record count was "0".
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Transaction is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  Transaction   Table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            ' Exceptions are both logged and passed to NewError under TableNameQB. No exception
            ' leaves Populate.
            glog.LogEntry(gError, "Error Populating Transaction  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

End Class
