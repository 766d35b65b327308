' Queries the QuickBooks Transaction table without changing it: a row count, every transaction, or
' transactions filtered by TxnID or RefNumber, with an optional paid-status filter and MaxReturned
' limit. Each query method follows the same path. It checks gConnected and gCancel, builds a
' QueryRq in the global gXmlBuilder, sends it into gResponse, and checks cancel and an empty
' response again. It then reads the status through GetAttributes and fills transactionList through
' WalkTransactionQueryRs. Outcomes are reported through the return value and errorMsg and through
' StatusEvent, CancelEvent and ErrorEvent. Request and response live in globals shared with the
' rest of the program, so two calls running at once would overwrite each other's data.
Imports Enumerations

Partial Public Class Transactions

    ''' <summary>
    ''' Replaced by a new empty list at the start of each query method, once the connection check
    ''' passes, and filled by WalkTransactionQueryRs. A successful call returns this same object, so
    ''' the caller's list and this field are one instance until the next query replaces the field.
    ''' </summary>
    Public transactionList As List(Of Transaction)

    '--- This table cannot insert/update/delete but can be queried through GetAllTransaction or GetTransactionByTxnIDs
    '   https://developer.intuit.com/app/developer/qbdesktop/docs/api-reference/qbdesktop/transaction
    Public Const TableNameQB As String = "Transaction"
    Public Const TableNameDB As String = "transaction"
    Public Const EnumTableName As qbTableName = qbTableName.Transaction

    '--- Allowed mutations
    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False

    '--- For table already existing in database. No DDL change
    Public Const FullPopulate As Boolean = True ' QODBC doesn't return all but only the main roots (1st level elements)

    Dim mRecordCount As Integer = 0
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False

    ''' <summary>
    ''' Copied from the globals only when a query returns status code "0". After a failed or
    ''' cancelled call these fields still hold the values from the last successful one.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""

    ''' <summary>
    ''' Raised synchronously inside the query methods. StatusEvent fires once before the request is
    ''' sent and once after the response arrives.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler

    ''' <summary>
    ''' ClearErrorList swaps in a new list rather than emptying this one. A list obtained earlier
    ''' through GetErrorList therefore keeps its entries and is no longer the one held here.
    ''' </summary>
    Dim errorList As New List(Of ErrorClass)

    Private mResponseQueue As New Queue(Of String)
    Private mTransactionParsedQueue As New Queue(Of List(Of Transaction))

    Public Sub ClearErrorList()
        errorList = New List(Of ErrorClass)
    End Sub

    Public ReadOnly Property GetErrorList As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property

    ''' <summary>
    ''' Returns the count read from the response metadata, or -1 when there is no connection, the
    ''' call is cancelled, the response is empty, the count cannot be parsed or an exception is
    ''' thrown. Because -1 cannot be a real count, callers test for it rather than for zero.
    ''' </summary>
    Function GetTransactionRecordCount(Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return -1
            End If

            ' Initialize 
            transactionList = New List(Of Transaction)
            Dim errorIdList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            '-------- Initialize request
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder

                '-------------------------- TRANSACTION ------------------------------------
                .NewClear()

                ' TableNameQB.Trim makes this "TransactionQueryRq". EndAggregate below must close
                ' the same name, so both strings have to change together.
                .OpenAggregateOnly($"{TableNameQB.Trim}QueryRq", "MetaDataOnly", "Start", "")
                ' 2147483647 is Integer.MaxValue, so the count request is not cut short by a
                ' return limit.
                .CreateElement("MaxReturned", "2147483647") '<MaxReturned>2147483647</MaxReturned>

                .EndAggregate($"{TableNameQB.Trim}QueryRq")


                ' An empty gResponse is treated below as a failed send and is reported with the
                ' text from gError and gStatusMessage.
                gResponse = gXmlBuilder.NewSendRequest()

            End With
            ' Replacing the global builder after the send means the next request anywhere in the
            ' program starts from an empty builder rather than from this request's elements.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' Cancel is checked again after the round trip, so a cancel set while waiting discards
            ' a response that did arrive.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return -1
            End If


            '--------- Parse
            GetRecordCountAttributes(TableNameQB)
            ' TryParse also writes the global gtotalRecord. For example, "125" sets gtotalRecord
            ' to 125 and returns 125, while "" or "abc" sets gtotalRecord to 0 and returns -1.
            ' Integer.Parse repeats the parse of a string already known to be valid.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                Return Integer.Parse(gRetCount)
            Else
                Return -1
            End If
            '------------ End parsing

        Catch ex As Exception
            ' Any exception in building, sending or parsing ends here with -1, with the message
            ' copied into both errorMsg and ErrorEvent.
            errorMsg = "Transaction table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " + ex.Message)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Get a list of all Transaction
    ''' </summary>
    '''Optional TransactionPaidStatus filter
    ''' <param name="errorMsg"></param>
    Function GetAllTransaction(Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
                                Optional ByVal MaxReturned As Integer = 0,
                             Optional ByRef errorMsg As String = "") As List(Of Transaction)

        ' Every failure returns a fresh empty list, so an empty result alone does not tell "no
        ' rows" from an error. Only errorMsg and ErrorEvent carry that difference.
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            ' Initialize 
            transactionList = New List(Of Transaction)
            Dim errorIdList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                '-------------------------- TRANSACTION ------------------------------------
                .NewClear()

                .OpenAggregateOnly($"{TableNameQB.Trim}QueryRq", "", "", "")
                ' A MaxReturned of 0 or less adds no limit element, so the response is not capped
                ' by this request.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                ' qbTransactionPaidStatuseNotSet means no PaidStatusFilter element. Any other code is turned into its XML tag
                ' through gEnum before it is sent.
                If TransactionPaidStatus <> qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet Then
                    ' The default argument All is not the not-set code. A call with default
                    ' arguments therefore still sends a PaidStatusFilter holding All's XML tag.
                    Dim e = gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus)
                    .CreateElement($"{TableNameQB.Trim}PaidStatusFilter", e.GetEnumXMLtagByCode(TransactionPaidStatus))
                End If

                .EndAggregate($"{TableNameQB.Trim}QueryRq")

                gResponse = .NewSendRequest()

            End With
            ' Cleared for the same reason as in GetTransactionRecordCount, so later requests do
            ' not inherit this request's elements.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If

            '--------- Parse
            GetAttributes(TableNameQB)

            ' Only status code "0" is parsed. Any other code takes the error branch, and no rows
            ' from that response are read into transactionList.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' WalkTransactionQueryRs fills the list passed in, and that same object is
                ' returned to the caller.
                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                ' gError and gStatusMessage come from the globals set by GetAttributes and the
                ' send. The class Status fields are left unchanged on this path.
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If
            '----------- End parsing

        Catch ex As Exception
            errorMsg = "Transaction table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Transaction)
        End Try

    End Function

    ''' <summary>
    ''' If TxnID(s) are specified, return a Transaction detail (only one if one TxnID is given)
    ''' </summary>
    ''' <param name="txnID">single TxnID to be sent in request</param>
    ''' <param name="txnIDs">set of TxnIDs</param>
    ''' <param name="errorMsg"></param>
    Function GetTransactionByTxnIDs(ByVal TxnID As String, Optional ByVal TxnIDs As List(Of String) = Nothing,
                                    Optional ByVal MaxReturned As Integer = 0,
                             Optional ByRef errorMsg As String = "") As List(Of Transaction)

        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            ' Initialize 
            transactionList = New List(Of Transaction)
            Dim errorIdList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            ' listTxnID is a copy of the caller's TxnIDs list when one is given, so the Add below
            ' does not change that list.
            Dim listTxnID = New List(Of String)
            ' The caller's TxnIDs come first and the single TxnID is appended last. For example,
            ' TxnIDs {"A","B"} with TxnID "C" sends A, B, C in that order.
            If Not IsNothing(TxnIDs) Then listTxnID = New List(Of String)(TxnIDs)
            ' A Nothing TxnID is skipped, and duplicates are not removed: TxnIDs {"A","B"} with
            ' TxnID "B" sends A, B, B. When both are absent, no TxnID element is written and the
            ' request has no TxnID filter.
            If Not IsNothing(TxnID) Then listTxnID.Add(TxnID)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                '-------------------------- TRANSACTION ------------------------------------
                .NewClear()

                .OpenAggregateOnly($"{TableNameQB.Trim}QueryRq", "", "", "")

                ' Each ID becomes its own TxnID element inside the one QueryRq, so many IDs cost a
                ' single round trip.
                For Each o In listTxnID
                    .CreateElement("TxnID", o)
                Next

                ' MaxReturned is written after all TxnID elements. qbXML validates element order,
                ' so new filter elements must keep this sequence.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .EndAggregate($"{TableNameQB.Trim}QueryRq")

                gResponse = .NewSendRequest()

            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If
            '------------ End building and sending request


            '--------- Parse
            GetAttributes(TableNameQB)

            ' This follows the same status handling as GetAllTransaction: the Status fields are
            ' set and transactionList is filled only on code "0".
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If
            '----------- End parsing

        Catch ex As Exception
            errorMsg = "Transaction table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Transaction)
        End Try

    End Function

    ''' <summary>
    ''' If RefNumber(s) are specified, return a Transaction detail (only one if one RefNumber is given). 
    ''' If RefNumber and TotalAmount are specified, return accordingly (just one possible).
    ''' </summary>
    ''' <param name="RefNumber">single RefNumber limit to 11 chars, full or part of. Not case sensitive</param>
    ''' <param name="RefNumbers">set of RefNumbers. Not case sensitive</param>
    ''' <param name="RefNumberCaseSensitive">If true the RefNumber will be case sensitive response></param>
    ''' <param name="TransactionPaidStatus">If not null will filter on this</param>
    ''' <param name="errorMsg"></param>
    Function GetTransactionByRefNumbers(ByVal RefNumber As String, Optional ByVal RefNumbers As List(Of String) = Nothing,
                                         Optional ByVal RefNumberCaseSensitive As Boolean = False,
                                         Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
                                         Optional ByVal MaxReturned As Integer = 0,
                                         Optional ByRef errorMsg As String = "") As List(Of Transaction)

        ' This method follows the same connect, cancel, send and parse path as
        ' GetTransactionByTxnIDs. The differences are the RefNumber elements and the optional
        ' paid-status filter.
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            ' Initialize 
            transactionList = New List(Of Transaction)
            Dim errorIdList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            ' listRef is a copy of the caller's RefNumbers list when one is given, so the Add
            ' below does not change that list.
            Dim listRef = New List(Of String)
            ' As with the TxnIDs, the list is built as RefNumbers first with RefNumber appended
            ' last. A Nothing value is skipped and repeats are sent as they are.
            If Not IsNothing(RefNumbers) Then listRef = New List(Of String)(RefNumbers)
            If Not IsNothing(RefNumber) Then listRef.Add(RefNumber)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                '-------------------------- TRANSACTION ------------------------------------
                .NewClear()

                .OpenAggregateOnly($"{TableNameQB.Trim}QueryRq", "", "", "")

                For Each o In listRef
                    ' The one flag applies to every value in the list, so case-sensitive and
                    ' case-insensitive RefNumbers cannot be mixed in one call.
                    If RefNumberCaseSensitive Then
                        .CreateElement("RefNumberCaseSensitive", o)
                    Else
                        .CreateElement("RefNumber", o)
                    End If
                Next

                ' A MaxReturned of 0 or less writes no limit element, as in the other query
                ' methods.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                ' The paid-status filter is added after the RefNumber and MaxReturned elements,
                ' and qbTransactionPaidStatuseNotSet leaves it out.
                If TransactionPaidStatus <> qbTransactionPaidStatus.qbTransactionPaidStatuseNotSet Then
                    ' With the default All, a PaidStatusFilter is still sent; only
                    ' qbTransactionPaidStatuseNotSet leaves it out. The XML tag comes from gEnum's
                    ' table for qbTransactionPaidStatus, not from the enum's name.
                    Dim e = gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus)
                    .CreateElement($"{TableNameQB.Trim}PaidStatusFilter", e.GetEnumXMLtagByCode(TransactionPaidStatus))
                End If

                .EndAggregate($"{TableNameQB.Trim}QueryRq")

                gResponse = .NewSendRequest()

            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If
            '------------ End building and sending request


            '--------- Parse
            GetAttributes(TableNameQB)

            ' Only status code "0" fills transactionList. Any other code returns a new empty list
            ' and raises ErrorEvent.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If
            '----------- End parsing

        Catch ex As Exception
            ' An exception anywhere in this method, including in the gEnum lookup, ends here with
            ' an empty list and the message copied into errorMsg.
            errorMsg = "Transaction table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Transaction)
        End Try

    End Function

End Class
