' Queries QuickBooks for transactions in five ways: by modified-date range, by modified-date
' macro, by transaction-date range, by transaction-date macro, and by entity type, each optionally
' narrowed by paid status and a cap on the count returned. Every public method follows the same
' path: check the shared gConnected flag and gCancel, build a TransactionQueryRq with the shared
' gXmlBuilder, send it, check gCancel again, read the status through GetAttributes, and parse the
' rows with WalkTransactionQueryRs into the shared transactionList field. Exceptions inside each
' Try are caught. Every failure sets the ByRef errorMsg, raises ErrorEvent and returns a new empty
' list, so an empty result alone does not tell a failure from a query that matched nothing.
Imports QBFC13Lib
Imports System.Data.OleDb
Imports EDIDB.SDKDataAccess
Imports Enumerations

Partial Public Class Transactions

    ''' <summary>
    ''' Returns transactions whose modified date falls between the two bounds. A MaxReturned of zero
    ''' or less sends no limit, and the NotSet paid status sends no paid-status filter. On success
    ''' the returned list is the same object held in transactionList.
    ''' </summary>
    Public Function GetTransactionModifiedDateRange(ByVal FromModifiedDate As Date,
                                                    ByVal ToModifiedDate As Date,
                                                    Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet,
                                                    Optional MaxReturned As Integer = 0,
                                                    Optional ByRef errorMsg As String = "") As List(Of Transaction)

        Try

            ' Nothing is built or sent without a connection, and errorMsg is left holding the
            ' reason for the caller.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            ' The range must be strictly increasing. With From and To both set to noon on the same
            ' day, the check is true and the call returns an empty list before anything is sent.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Transaction table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Transaction)
            End If

            ' A fresh list is made on each call, so a list returned by an earlier call is not
            ' cleared when transactionList is reassigned here.
            transactionList = New List(Of Transaction)
            Dim errorDescList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is checked before the request is built, and again after the reply arrives,
            ' so a cancel at either point raises CancelEvent and returns an empty list.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                ' The builder is cleared before the request aggregate is opened, so no elements
                ' from an earlier request end up in this one.
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")

                ' Only a positive count is written. For example, 50 adds a MaxReturned element
                ' with the text 50, while 0 or -1 adds nothing.
                If (MaxReturned > 0) Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                .OpenAggregateOnly("TransactionModifiedDateRangeFilter", "", "", "")
                ' Each date is turned into text with ToString and then passed through QBFormatDate
                ' before it becomes the element value.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("TransactionModifiedDateRangeFilter")

                ' The enum value is not written as a number. gEnum maps it to its XML tag text,
                ' and that text becomes the element value.
                If TransactionPaidStatus <> qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(TransactionPaidStatus))
                End If

                .EndAggregate("TransactionQueryRq")
                ' The reply text is stored in the shared gResponse, which GetAttributes and
                ' WalkTransactionQueryRs read later in this method.
                gResponse = .NewSendRequest()
            End With
            ' A new builder is left in gXmlBuilder once the request has been sent.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel that arrives while QuickBooks is answering discards the reply that was
            ' already received.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            ' An empty reply is handled here, before any parsing, with gError and gStatusMessage
            ' copied into both errorMsg and the event text.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". " & "StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

            ' This call must come before the status check, because the check reads gStatusCode and
            ' copies gStatusSeverity and gStatusMessage.
            GetAttributes(TableNameQB)

            ' The status code is compared as the string "0". Any other value, including a non-zero
            ' warning code, takes the error branch and returns no rows.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' Rows are added to transactionList, and that same list object is returned.
                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". " & "StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If
        Catch ex As Exception
            ' Any exception from building, sending or parsing ends here, so the caller always gets
            ' a list and never an exception from inside the Try.
            errorMsg = "Transaction table. " & "ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Transaction table. " & "ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Transaction)
        End Try
    End Function

    ''' <summary>
    ''' Works like GetTransactionModifiedDateRange, but the modified-date range is given as a
    ''' QuickBooks date macro instead of two dates. There is no ordering check, since no bounds are
    ''' passed in.
    ''' </summary>
    Public Function GetTransactionModifiedDateMacro(ByVal DateMacro As qbDateMacro,
                                                    Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet,
                                                    Optional MaxReturned As Integer = 0,
                                                    Optional ByRef errorMsg As String = "") As List(Of Transaction)

        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            ' The list is replaced before the query, so even the cancel return below leaves
            ' transactionList empty instead of holding the previous call's rows.
            transactionList = New List(Of Transaction)
            Dim errorDescList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            gXmlBuilder = New XMLBLDR()

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")

                If (MaxReturned > 0) Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                ' The macro goes inside the same TransactionModifiedDateRangeFilter aggregate that
                ' the explicit-date method fills with From and To elements.
                .OpenAggregateOnly("TransactionModifiedDateRangeFilter", "", "", "")
                ' The macro's XML tag comes from the gEnum table for qbDateMacro, which is a
                ' different table from the one used for paid status.
                .CreateElement("DateMacro", gEnum.GetQBEnumByEnumType(EnumType.qbDateMacro).GetEnumXMLtagByCode(DateMacro))
                .EndAggregate("TransactionModifiedDateRangeFilter")

                If TransactionPaidStatus <> qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(TransactionPaidStatus))
                End If

                .EndAggregate("TransactionQueryRq")
                ' The request is sent while still inside the With block, and the reply replaces
                ' whatever gResponse held before.
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' The order matches the date-range methods: StatusEvent first, then the cancel check.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". " & "StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

            ' Status fields are read from the reply before any row is parsed.
            GetAttributes(TableNameQB)

            ' Only on success are the status fields copied to the instance properties StatusCode,
            ' StatusSeverity and StatusMessage. On failure they keep their earlier values.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". " & "StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

        Catch ex As Exception
            errorMsg = "Transaction table. " & "ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Transaction table. " & "ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Transaction)
        End Try
    End Function

    ''' <summary>
    ''' Filters on the transaction date instead of the modified date, using the
    ''' TransactionDateRangeFilter aggregate with FromTxnDate and ToTxnDate. The other steps match
    ''' the modified-date range method.
    ''' </summary>
    Public Function GetTransactionDateRange(ByVal FromTxnDate As Date,
                                            ByVal ToTxnDate As Date,
                                            Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet,
                                            Optional MaxReturned As Integer = 0,
                                            Optional ByRef errorMsg As String = "") As List(Of Transaction)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            ' This branch sets errorMsg, raises ErrorEvent and returns an empty list. The message
            ' text names the modified-date parameters.
            If FromTxnDate >= ToTxnDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Transaction table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Transaction)
            End If

            ' The list is reset only after both validation checks pass. A rejected range leaves
            ' transactionList as the previous call left it.
            transactionList = New List(Of Transaction)
            Dim errorDescList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")

                If (MaxReturned > 0) Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                ' This aggregate is named differently from the modified-date one, and its child
                ' elements are FromTxnDate and ToTxnDate.
                .OpenAggregateOnly("TransactionDateRangeFilter", "", "", "")
                ' Both bounds go through the same ToString and QBFormatDate conversion as in the
                ' modified-date method.
                .CreateElement("FromTxnDate", .QBFormatDate(FromTxnDate.ToString))
                .CreateElement("ToTxnDate", .QBFormatDate(ToTxnDate.ToString))
                .EndAggregate("TransactionDateRangeFilter")

                If TransactionPaidStatus <> qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(TransactionPaidStatus))
                End If

                .EndAggregate("TransactionQueryRq")
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            ' An empty gResponse means no reply text was received, and gError carries whatever the
            ' send left there.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". " & "StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' WalkTransactionQueryRs is called with an empty string as its second argument,
                ' the same as in every other method here.
                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". " & "StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

        Catch ex As Exception
            errorMsg = "Transaction table. " & "ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Transaction table. " & "ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Transaction)
        End Try
    End Function

    ''' <summary>
    ''' Transaction-date counterpart of the modified-date macro method, with the macro placed inside
    ''' TransactionDateRangeFilter.
    ''' </summary>
    Public Function GetTransactionDateRangeDateMacro(ByVal DateMacro As qbDateMacro,
                                                     Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet,
                                                     Optional MaxReturned As Integer = 0,
                                                     Optional ByRef errorMsg As String = "") As List(Of Transaction)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            transactionList = New List(Of Transaction)
            Dim errorDescList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            gXmlBuilder = New XMLBLDR()

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")

                ' The limit element is written before the date filter, the same as in the other
                ' methods, so every request has the same element order.
                If (MaxReturned > 0) Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                .OpenAggregateOnly("TransactionDateRangeFilter", "", "", "")
                ' Only the macro element is written inside this aggregate, with no From or To
                ' dates.
                .CreateElement("DateMacro", gEnum.GetQBEnumByEnumType(EnumType.qbDateMacro).GetEnumXMLtagByCode(DateMacro))
                .EndAggregate("TransactionDateRangeFilter")

                If TransactionPaidStatus <> qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet Then
                    ' The paid-status filter comes after the date filter aggregate closes, so it
                    ' sits directly under TransactionQueryRq.
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(TransactionPaidStatus))
                End If

                .EndAggregate("TransactionQueryRq")
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". " & "StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

            GetAttributes(TableNameQB)

            ' A reply that is not empty but has a non-zero code goes to the Else branch, which
            ' reports gError and gStatusMessage.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". " & "StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

        Catch ex As Exception
            errorMsg = "Transaction table. " & "ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Transaction table. " & "ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Transaction)
        End Try
    End Function

    ''' <summary>
    ''' Returns transactions whose entity matches any of the listed entity types. The filter list is
    ''' made of the optional EntityTypes entries followed by EntityType, and each entry is sent as
    ''' its own EntityTypeFilter element.
    ''' </summary>
    Public Function GetTransactionByEntityEntityTypes(ByVal EntityType As qbEntityTypeFilter,
                                                      Optional ByVal EntityTypes As List(Of qbEntityTypeFilter) = Nothing,
                                                      Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet,
                                                      Optional MaxReturned As Integer = 0,
                                                      Optional ByRef errorMsg As String = "") As List(Of Transaction)

        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            transactionList = New List(Of Transaction)
            Dim errorDescList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            ' Starts as an empty list, so a Nothing EntityTypes still leaves a list to add to and
            ' loop over.
            Dim otherEntity As New List(Of qbEntityTypeFilter)

            ' This assigns a copy of the caller's list, so the Add below does not change the
            ' list the caller passed in.
            If Not IsNothing(EntityTypes) Then
                otherEntity = New List(Of qbEntityTypeFilter)(EntityTypes)
            End If

            ' EntityType is an enum value, which IsNothing never reports as Nothing, so this Add
            ' runs on every call. With EntityTypes holding two entries, the filter gets three
            ' elements, in list order, with EntityType last.
            If Not IsNothing(EntityType) Then
                otherEntity.Add(EntityType)
            End If

            gXmlBuilder = New XMLBLDR()

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")

                If (MaxReturned > 0) Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                ' All entity type elements are written inside this one aggregate, and it closes
                ' before the paid-status filter is added.
                .OpenAggregateOnly("TransactionEntityFilter", "", "", "")

                ' Each entry is written as its XML tag, looked up through gEnum as the paid-status
                ' and date-macro values are.
                For Each EntityConsider As qbEntityTypeFilter In otherEntity
                    .CreateElement("EntityTypeFilter", gEnum.GetQBEnumByEnumType(EnumType.qbEntityTypeFilter).GetEnumXMLtagByCode(EntityConsider))
                Next

                .EndAggregate("TransactionEntityFilter")

                If TransactionPaidStatus <> qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(TransactionPaidStatus))
                End If

                .EndAggregate("TransactionQueryRq")
                ' As in the other methods, the reply lands in gResponse, and the fresh builder
                ' assigned after the With block does not affect it.
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". " & "StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

            GetAttributes(TableNameQB)

            ' The success path is the same as in the date methods: copy the status fields, walk
            ' the reply into transactionList, and return that list.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " & gError & ". " & "StatusMessage: " & gStatusMessage)
                Return New List(Of Transaction)
            End If

        Catch ex As Exception
            ' The exception message is copied into errorMsg and the event text, and the method
            ' returns an empty list.
            errorMsg = "Transaction table. " & "ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Transaction table. " & "ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Transaction)
        End Try
    End Function

End Class
