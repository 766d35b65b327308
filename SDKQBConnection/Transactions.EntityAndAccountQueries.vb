Imports Enumerations
Imports SDKDatabase
Imports System.Xml

Partial Public Class Transactions

    ''' <summary>
    ''' Method to import Transactions by passing in certain parameters which become filters in Quickbooks
    ''' </summary>
    ''' <returns>Returns a list of Transaction objects matching the filters (if any) after the data has been saved to the database.</returns>
    ''' <remarks>Use this method to import into your accounting system. Pass in the parameters necessary to retrieve your qbEntity rows from the
    ''' Quickbooks company file and in the QuickBooksConnection_[QBVersion].mdb
    ''' found in the bin folder of the project. See the documentation at the beginning of the class for more details regarding
    ''' the parameters that set up the filters. 
    ''' <exception cref="System.Exception">General Exception object</exception>
    '''</remarks>
    Public Function GetTransactionByEntityListIDs(ByVal ListID As String,
                                         Optional ByVal ListIDs As List(Of String) = Nothing,
                                         Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
                                         Optional ByVal MaxReturned As Integer = Nothing,
                                         Optional ByRef errorMsg As String = "") As List(Of Transaction)


        Try


            ' The connection check runs before transactionList is reset. A call that stops here
            ' leaves the field holding the previous call's list. The cancel and error exits
            ' further down leave it as the new empty list.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            'intialize transactionsList and associated Collections
            transactionList = New List(Of Transaction)
            Dim CollectionList As New List(Of String)

            ' start the import process
            RaiseEvent StatusEvent("Querying QuickBooks")

            'gets the CancelFlag status and kicks out of the method if cancel has been clicked.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If


            Dim iFilterLists As New List(Of String)
            If Not IsNothing(ListIDs) Then
                iFilterLists = New List(Of String)(ListIDs)
            End If
            ' ListID is added after the ListIDs entries, and a value present in both is sent
            ' twice. If both are Nothing, the loop below writes nothing and
            ' TransactionEntityFilter goes out with no children.
            If Not IsNothing(ListID) Then
                iFilterLists.Add(ListID)
            End If

            'FILTER Build the XML string
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                ' Child elements are written in this order: MaxReturned, the filter aggregate,
                ' then the paid-status element. qbXML checks element order against its schema, so
                ' a new element must go in its schema position, not simply at the end.
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")

                'MaxReturned
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                'TransactionEntityFilter
                .OpenAggregateOnly("TransactionEntityFilter", "", "", "") 'UpperCase
                For Each iFilterList As String In iFilterLists
                    .CreateElement("ListID", iFilterList) 'LISTID filter - UpperCase
                Next
                .EndAggregate("TransactionEntityFilter") 'TransactionEntityFilter - Accounts : UpperCase

                ' All is the only value that adds nothing to the request, so no paid-status
                ' restriction is sent. Any other value is sent as the tag text gEnum returns for
                ' it.
                If Not TransactionPaidStatus = qbTransactionPaidStatus.All Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(TransactionPaidStatus))
                End If


                'end xml query request
                .EndAggregate("TransactionQueryRq") 'TransactionQueryRq - Transactions : UpperCase
                ' gResponse is not local to this method. The empty-string and status checks below
                ' read whatever this send left in it.
                gResponse = .NewSendRequest
            End With

            'clears the gXMLBuilder
            gXmlBuilder = New XMLBLDR

            ' This second cancel check comes after the request has already run, so cancelling here
            ' discards a response that was received.
            RaiseEvent StatusEvent("QuickBooks Queried")
            'gets the CancelFlag status and kicks out of the method if cancel has been clicked.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If


            'Start Parsing
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If

            'GET THE STATUSCODE AND STATUSMESSAGE CURRENTLY IN THE ROOT NODE
            GetAttributes(TableNameQB)

            ' Only the exact string "0" counts as success. Any other status code raises
            ' ErrorEvent, sets errorMsg and returns an empty list. A successful query with no
            ' matches also returns an empty list, so callers must check errorMsg or the events to
            ' tell the two apart.
            If gStatusCode = "0" Then
                ' StatusCode, StatusSeverity and StatusMessage are copied only on this path. After
                ' a failed or cancelled call they still hold the values from the last successful
                ' call.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage


                ' The list passed here is the same instance the transactionList field holds, and
                ' that instance is returned. The field and the result are one list until the next
                ' call replaces the field.
                WalkTransactionQueryRs(transactionList, "")
                Return transactionList
            Else
                ' errorMsg gets the text without the "Transaction table: " prefix that the
                ' ErrorEvent text carries.
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If


        Catch ex As Exception

            ' No exception leaves this method. The message goes to errorMsg and ErrorEvent, and an
            ' empty list is returned.
            errorMsg = "Transaction table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Transaction)
        End Try


    End Function

    ''' <summary>
    ''' Method to import Transactions by passing in certain parameters which become filters in Quickbooks
    ''' </summary>
    ''' <returns>Returns a list of Transaction objects matching the filters (if any) after the data has been saved to the database.</returns>
    ''' <remarks>Use this method to import into your accounting system. Pass in the parameters necessary to retrieve your qbEntity rows from the
    ''' Quickbooks company file and in the QuickBooksConnection_[QBVersion].mdb
    ''' found in the bin folder of the project. See the documentation at the beginning of the class for more details regarding
    ''' the parameters that set up the filters. 
    ''' <exception cref="System.Exception">General Exception object</exception>
    '''</remarks>
    Public Function GetTransactionByEntityFullNames(ByVal FullName As String,
                                         Optional ByVal FullNames As List(Of String) = Nothing,
                                         Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
                                         Optional ByVal MaxReturned As Integer = Nothing,
                                         Optional ByRef errorMsg As String = "") As List(Of Transaction)


        Try


            ' As in GetTransactionByEntityListIDs, the connection check comes before the field
            ' reset, so a call without a connection leaves transactionList unchanged.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            'intialize transactionsList and associated Collections
            transactionList = New List(Of Transaction)
            Dim CollectionList As New List(Of String)

            ' start the import process
            RaiseEvent StatusEvent("Querying QuickBooks")

            'gets the CancelFlag status and kicks out of the method if cancel has been clicked.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If


            Dim iFilterLists As New List(Of String)
            If Not IsNothing(FullNames) Then
                iFilterLists = New List(Of String)(FullNames)
            End If
            ' FullName is added after the FullNames entries, and a name present in both is sent
            ' twice. If both are Nothing, TransactionEntityFilter is sent with no FullName inside.
            If Not IsNothing(FullName) Then
                iFilterLists.Add(FullName)
            End If

            'FILTER Build the XML string
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")

                'MaxReturned
                If MaxReturned > 0 Then
                    ' Zero, the default, or a negative value sends no limit.
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                'TransactionEntityFilter
                .OpenAggregateOnly("TransactionEntityFilter", "", "", "") 'UpperCase
                For Each iFilterList As String In iFilterLists
                    .CreateElement("FullName", iFilterList) 'FullName filter - UpperCase
                Next
                .EndAggregate("TransactionEntityFilter") 'TransactionEntityFilter - Accounts : UpperCase

                If Not TransactionPaidStatus = qbTransactionPaidStatus.All Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(TransactionPaidStatus))
                End If


                'end xml query request
                .EndAggregate("TransactionQueryRq") 'TransactionQueryRq - Transactions : UpperCase
                gResponse = .NewSendRequest
            End With

            'clears the gXMLBuilder
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            'gets the CancelFlag status and kicks out of the method if cancel has been clicked.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If


            'Start Parsing
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If

            'GET THE STATUSCODE AND STATUSMESSAGE CURRENTLY IN THE ROOT NODE
            GetAttributes(TableNameQB)

            ' Same rule as the ListID query: only "0" is success, and the public status fields are
            ' updated on this path only.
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


        Catch ex As Exception
            ' Exceptions are not rethrown; the caller sees them only through errorMsg and
            ' ErrorEvent.
            errorMsg = "Transaction table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Transaction)

        End Try


    End Function

    ''' <summary>
    ''' Method to import Transactions by passing in certain parameters which become filters in Quickbooks
    ''' </summary>
    ''' <returns>Returns a list of Transaction objects matching the filters (if any) after the data has been saved to the database.</returns>
    ''' <remarks>Use this method to import into your accounting system. Pass in the parameters necessary to retrieve your qbEntity rows from the
    ''' Quickbooks company file and in the QuickBooksConnection_[QBVersion].mdb
    ''' found in the bin folder of the project. See the documentation at the beginning of the class for more details regarding
    ''' the parameters that set up the filters. 
    ''' <exception cref="System.Exception">General Exception object</exception>
    '''</remarks>
    Public Function GetTransactionByEntityListIDWithChildren(ByVal ListIDWithChildren As String,
                                         Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
                                         Optional ByVal MaxReturned As Integer = Nothing,
                                         Optional ByRef errorMsg As String = "") As List(Of Transaction)


        ' This method takes one entity. ListIDWithChildren is the single child of
        ' TransactionEntityFilter, so there is no list to merge and no duplicate case.
        Try


            ' Checked before the field reset, so an unconnected call leaves transactionList as it
            ' was.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            'intialize transactionsList and associated Collections
            transactionList = New List(Of Transaction)
            Dim CollectionList As New List(Of String)

            ' start the import process
            RaiseEvent StatusEvent("Querying QuickBooks")

            'gets the CancelFlag status and kicks out of the method if cancel has been clicked.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            'FILTER Build the XML string
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")

                'MaxReturned
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                'TransactionEntityFilter
                .OpenAggregateOnly("TransactionEntityFilter", "", "", "") 'UpperCase

                'ListIDWithChildren filter - UpperCase
                .CreateElement("ListIDWithChildren", ListIDWithChildren) 'ListIDWithChildren filter - UpperCase

                .EndAggregate("TransactionEntityFilter") 'TransactionEntityFilter - Accounts : UpperCase

                If Not TransactionPaidStatus = qbTransactionPaidStatus.All Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(TransactionPaidStatus))
                End If


                'end xml query request
                .EndAggregate("TransactionQueryRq") 'TransactionQueryRq - Transactions : UpperCase
                gResponse = .NewSendRequest
            End With

            'clears the gXMLBuilder
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            'gets the CancelFlag status and kicks out of the method if cancel has been clicked.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If


            'Start Parsing
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If

            'GET THE STATUSCODE AND STATUSMESSAGE CURRENTLY IN THE ROOT NODE
            GetAttributes(TableNameQB)

            ' Only "0" is success. Any other code returns an empty list and leaves the public
            ' status fields untouched.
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


        Catch ex As Exception

            ' Exceptions end here as errorMsg and ErrorEvent; nothing is rethrown.
            errorMsg = "Transaction table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Transaction)
        End Try


    End Function

    ''' <summary>
    ''' Method to import Transactions by passing in certain parameters which become filters in Quickbooks
    ''' </summary>
    ''' <returns>Returns a list of Transaction objects matching the filters (if any) after the data has been saved to the database.</returns>
    ''' <remarks>Use this method to import into your accounting system. Pass in the parameters necessary to retrieve your qbEntity rows from the
    ''' Quickbooks company file and in the QuickBooksConnection_[QBVersion].mdb
    ''' found in the bin folder of the project. See the documentation at the beginning of the class for more details regarding
    ''' the parameters that set up the filters. 
    ''' <exception cref="System.Exception">General Exception object</exception>
    '''</remarks>
    Public Function GetTransactionByEntityFullNameWithChildren(ByVal FullNameWithChildren As String,
                                         Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
                                         Optional ByVal MaxReturned As Integer = Nothing,
                                         Optional ByRef errorMsg As String = "") As List(Of Transaction)


        ' This method takes one entity. FullNameWithChildren is the single child of
        ' TransactionEntityFilter.
        Try

            ' Checked before the field reset, so an unconnected call leaves transactionList as it
            ' was.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            'intialize transactionsList and associated Collections
            transactionList = New List(Of Transaction)
            Dim CollectionList As New List(Of String)

            ' start the import process
            RaiseEvent StatusEvent("Querying QuickBooks")

            'gets the CancelFlag status and kicks out of the method if cancel has been clicked.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            'FILTER Build the XML string
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")

                'MaxReturned
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                'TransactionEntityFilter
                .OpenAggregateOnly("TransactionEntityFilter", "", "", "") 'UpperCase

                'FullNameWithChildren filter - UpperCase
                .CreateElement("FullNameWithChildren", FullNameWithChildren) 'FullNameWithChildren filter - UpperCase

                .EndAggregate("TransactionEntityFilter") 'TransactionEntityFilter - Accounts : UpperCase

                If Not TransactionPaidStatus = qbTransactionPaidStatus.All Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(TransactionPaidStatus))
                End If


                'end xml query request
                .EndAggregate("TransactionQueryRq") 'TransactionQueryRq - Transactions : UpperCase
                gResponse = .NewSendRequest
            End With

            'clears the gXMLBuilder
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            'gets the CancelFlag status and kicks out of the method if cancel has been clicked.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If


            'Start Parsing
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If

            'GET THE STATUSCODE AND STATUSMESSAGE CURRENTLY IN THE ROOT NODE
            GetAttributes(TableNameQB)

            ' Only "0" is success. Any other code returns an empty list and leaves the public
            ' status fields untouched.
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


        Catch ex As Exception

            ' Exceptions end here as errorMsg and ErrorEvent; nothing is rethrown.
            errorMsg = "Transaction table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Transaction)
        End Try


    End Function

    ''' <summary>
    ''' Method to import Transactions by passing in certain parameters which become filters in Quickbooks
    ''' </summary>
    ''' <returns>Returns a list of Transaction objects matching the filters (if any) after the data has been saved to the database.</returns>
    ''' <remarks>Use this method to import into your accounting system. Pass in the parameters necessary to retrieve your qbEntity rows from the
    ''' Quickbooks company file and in the QuickBooksConnection_[QBVersion].mdb
    ''' found in the bin folder of the project. See the documentation at the beginning of the class for more details regarding
    ''' the parameters that set up the filters. 
    ''' <exception cref="System.Exception">General Exception object</exception>
    '''</remarks>
    Public Function GetTransactionByAccountTypeFilters(ByVal AccountTypeFilter As qbAccountTypeFilter,
                                         Optional ByVal TransactionPaidStatus As qbTransactionPaidStatus = qbTransactionPaidStatus.All,
                                         Optional ByVal MaxReturned As Integer = Nothing,
                                         Optional ByRef errorMsg As String = "") As List(Of Transaction)


        ' This method filters through TransactionAccountFilter and sends no
        ' TransactionEntityFilter at all.
        Try


            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Transaction table: Error: No QuickBooks connection was found")
                Return New List(Of Transaction)
            End If

            'intialize transactionsList and associated Collections
            transactionList = New List(Of Transaction)
            Dim CollectionList As New List(Of String)

            ' start the import process
            RaiseEvent StatusEvent("Querying QuickBooks")

            'gets the CancelFlag status and kicks out of the method if cancel has been clicked.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If

            'FILTER Build the XML string
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TransactionQueryRq", "", "", "")
                'MaxReturned
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If


                .OpenAggregateOnly("TransactionAccountFilter", "", "", "") 'UpperCase
                ' The account type is sent as the tag text gEnum returns from the
                ' eqbAccountTypeFilterEnum table. Unlike the paid status, it has no skip value, so
                ' this element is always written.
                .CreateElement("AccountTypeFilter", gEnum.GetQBEnumByEnumType(EnumType.qbAccountTypeFilter).GetEnumXMLtagByCode(AccountTypeFilter)) 'AccountTypeFilter filter - UpperCase
                .EndAggregate("TransactionAccountFilter") 'TransactionAccountFilter : UpperCase

                ' Written after TransactionAccountFilter to keep the schema order used in the
                ' other queries.
                If Not TransactionPaidStatus = qbTransactionPaidStatus.All Then
                    .CreateElement("TransactionPaidStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTransactionPaidStatus).GetEnumXMLtagByCode(TransactionPaidStatus))
                End If


                'end xml query request
                .EndAggregate("TransactionQueryRq") 'TransactionQueryRq - Transactions : UpperCase
                gResponse = .NewSendRequest
            End With

            'clears the gXMLBuilder
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            'gets the CancelFlag status and kicks out of the method if cancel has been clicked.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Transaction)
            End If


            'Start Parsing
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Transaction table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Transaction)
            End If

            'GET THE STATUSCODE AND STATUSMESSAGE CURRENTLY IN THE ROOT NODE
            GetAttributes(TableNameQB)

            ' Only "0" is success. Any other code returns an empty list and leaves the public
            ' status fields untouched.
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


        Catch ex As Exception

            ' Exceptions end here as errorMsg and ErrorEvent; nothing is rethrown.
            errorMsg = "Transaction table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Transaction table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Transaction)
        End Try


    End Function


End Class
