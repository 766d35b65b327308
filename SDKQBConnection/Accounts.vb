' Moves QuickBooks account records between QuickBooks and a relational database using qbXML
' requests. The query methods build an AccountQueryRq in the shared gXmlBuilder and send it. They
' then check the globals gResponse and gStatusCode and parse each AccountRet into an Account held
' in accountList. Populate and RefreshFromQB write that list to Access, SQL Server, Azure, MySQL
' or Oracle: a row is updated when a lookup finds its ListID and inserted otherwise. UpdateQB and
' UpdateQuickBooks go the other way, sending add, modify and delete requests and optionally
' writing the replies back to the database. Most state moves through module-level globals, so one
' call's status, reply and lists can be overwritten by the next call.
Imports System.Xml

Public Class Accounts
    ''' <summary>
    ''' Working list shared by the query methods, Populate, RefreshFromQB, AddRecords, ModRecords
    ''' and AddToAccountList. Each of these assigns a fresh list rather than clearing the old one. A
    ''' list already returned to a caller is therefore not emptied by later calls. AddToAccountList,
    ''' however, appends to whichever list the most recent call created.
    ''' </summary>
    Public accountList As List(Of Account) = New List(Of Account)
    ''' <summary>
    ''' Filled by UpdateQB with database rows from three readers: the update rows, then the add
    ''' rows, then the delete rows. It is then walked once to send each record to QuickBooks by its
    ''' Operation value.
    ''' </summary>
    Public accountListToUpd As List(Of Account) = New List(Of Account)
    ''' <summary>
    ''' StatusCode, StatusSeverity and StatusMessage copy the reply status globals after a query
    ''' whose status is "0", and after any add or modify reply. A failed query leaves the earlier
    ''' values in place.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""
    ''' <summary>
    ''' TableNameQB is passed to the shared request, parsing and error helpers; TableNameDB goes to
    ''' the database helpers. The SQL text in the four populate routines names the account table
    ''' directly and does not read TableNameDB.
    ''' </summary>
    Public Const TableNameQB As String = "Account"
    Public Const TableNameDB As String = "account"
    ''' <summary>
    ''' Same value as the Enumerations.qbTableName.Account passed to the shared request helpers in
    ''' Populate, RefreshFromQB and HandlesDeletedListFromQB.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Account
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Raised with short progress texts, for example "Querying QuickBooks" before a send and
    ''' "QuickBooks Queried" after it.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Raised with a running count and a total. During a database write the pair is gRecordSent and
    ''' gtotalRecord, so writing 120 accounts ends with an event reporting 120 of 120.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised when a method stops because it sees gCancel set. The method then returns its empty
    ''' list, -1 or False.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Raised by the public query and delete methods with a message that begins "Account table",
    ''' alongside the errorMsg text those methods return.
    ''' </summary>
    Public Event ErrorEvent(ByVal _Message As String)
    ''' <summary>
    ''' Holds errors from UpdateQuickBooks and its helpers AddSetRecords and UpdateRecords, which
    ''' pass this list as the last argument to NewError. The other paths in this class call NewError
    ''' without a list argument.
    ''' </summary>
    Private errorList As List(Of ErrorClass) = New List(Of ErrorClass)
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    '''  ClearErrorList
    ''' </summary>
    Public Sub ClearErrorList()
        ' Replaces the list instead of clearing it, so a list obtained earlier from GetErrorList
        ' keeps its entries.
        errorList = New List(Of ErrorClass)
    End Sub
    ''' <summary>
    ''' GetErrorList
    ''' </summary>
    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)
        Get
            ' Returns the live list, not a copy. Errors added later appear in a reference taken
            ' now, until ClearErrorList swaps in a new list.
            Return errorList
        End Get
    End Property
    ''' <summary>
    ''' GetAccountRecordCount
    ''' </summary>
    Public Function GetAccountRecordCount(Optional ByRef errorMsg As String = "") As Integer
        ' Returns the account count QuickBooks reports, or -1 on any failure: no connection, a
        ' cancel, an empty reply, a count that is not a number, or an exception. errorMsg is
        ' filled for the connection, reply and exception failures. A cancel or an unparsable count
        ' leaves errorMsg unchanged.
        Try
            ' gConnected is the shared session flag; no request is built without it.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                ' A real count cannot be negative, so -1 is an unambiguous failure marker;
                ' errorMsg says which failure happened.
                Return -1
            End If
            ' Reset even though this request reads only a count, so accountList is empty after the
            ' call.
            accountList = New List(Of Account)
            Dim _orderList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is tested before the send and again after it, so a cancel set while the
            ' request is out still discards the reply.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If
            'INITIALIZE XML
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                ' The request is opened with the MetaDataOnly argument, and MaxReturned is set to
                ' 2147483647, which is Integer.MaxValue, so the count is not capped by a page
                ' size.
                .OpenAggregateOnly("AccountQueryRq", "MetaDataOnly", "", "")
                .CreateElement("MaxReturned", "2147483647")
                .EndAggregate("AccountQueryRq")
                ' NewSendRequest sends the built XML and returns the reply text. When it returns
                ' an empty string, the code below reports gError and gStatusMessage instead of
                ' parsing.
                gResponse = gXmlBuilder.NewSendRequest
            End With
            ' The builder is replaced after the send, so the next request in the session starts
            ' empty.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If
            ' An empty reply means the send itself failed. This is kept separate from a QuickBooks
            ' error status, which would arrive inside a non-empty reply.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If
            ' Reads the count attributes of the reply for this table and leaves the count text in
            ' gRetCount.
            GetRecordCountAttributesFullPopulateTables(TableNameQB)

            ' TryParse also stores the number in gtotalRecord. For gRetCount "42", gtotalRecord
            ' becomes 42 and 42 is returned. For "" or "n/a", TryParse fails, sets gtotalRecord to
            ' 0, and -1 is returned.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                Return Integer.Parse(gRetCount)
            Else
                Return -1
            End If
        Catch ex As Exception
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' GetAllAccounts
    ''' </summary>
    Public Function GetAllAccounts(Optional ByVal ActiveStatus As Enumerations.qbActiveStatus = Enumerations.qbActiveStatus.All,
                                   Optional ByRef errorMsg As String = "") As List(Of Account)
        ' Returns every account that matches ActiveStatus, or an empty list on failure. On success
        ' the returned object is the accountList field itself. errorMsg is set on connection,
        ' reply, status and exception failures, but not on a cancel.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                ' Every failure returns a new empty list rather than Nothing, so callers can loop
                ' over the result without a null check.
                Return New List(Of Account)
            End If
            ' Starting a new list here means a failure later in the method leaves accountList
            ' empty rather than holding the previous query's records.
            accountList = New List(Of Account)
            Dim _orderList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If

            'INITIALIZE XML
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("AccountQueryRq", "", "", "")
                ' gEnum converts the qbActiveStatus value to the tag text written into the
                ' ActiveStatus element.
                .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
                .EndAggregate("AccountQueryRq")
                gResponse = .NewSendRequest

            End With
            ' The builder is replaced after the send, as in the other query methods, so the next
            ' request does not inherit this one's elements.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If
            ' An empty reply is a failed send; gError and gStatusMessage carry the text reported
            ' to the caller.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

            ' GetAttributes reads the reply status into gStatusCode, gStatusSeverity and
            ' gStatusMessage, which the next test depends on.
            GetAttributes(TableNameQB)
            ' Only status "0" counts as success. Any other code gives an empty list, an errorMsg
            ' and an ErrorEvent, even if the reply also holds records.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' No reply text is passed, so WalkAccountQueryRs parses gResponse and adds one
                ' Account per AccountRet to accountList.
                WalkAccountQueryRs(accountList)
                Return accountList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

        Catch ex As Exception
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Account)
        End Try
    End Function
    ''' <summary>
    ''' GetAccountsByListIDs
    ''' </summary>
    Public Function GetAccountsByListIDs(ByVal ListID As String,
                                     Optional ListIDs As List(Of String) = Nothing,
                                     Optional ByRef errorMsg As String = "") As List(Of Account)
        ' Returns the accounts for the requested ListIDs. The connection, cancel, reply and status
        ' handling is the same as in GetAllAccounts.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                Return New List(Of Account)
            End If
            accountList = New List(Of Account)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If
            Dim _orderList As New List(Of String)
            ' A copy of the caller's list is used, so ListID is not appended to it. Only Nothing
            ' is skipped: an empty string is still sent, and duplicates are not removed. With both
            ' arguments missing, the request carries no ListID element at all.
            If Not IsNothing(ListIDs) Then
                _orderList = New List(Of String)(ListIDs)
            End If
            If Not IsNothing(ListID) Then
                _orderList.Add(ListID)
            End If

            'INITIALIZE XML
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("AccountQueryRq", "", "", "")
                ' One ListID element per entry, the caller's list first and ListID last. For
                ' example, ListIDs {"A1", "B2"} with ListID "C3" gives three elements in the order
                ' A1, B2, C3.
                For Each _listid As String In _orderList
                    .CreateElement("ListID", _listid)
                Next
                .EndAggregate("AccountQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

            ' From here the flow matches GetAllAccounts: status "0" parses the reply into
            ' accountList; any other status returns an empty list.
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkAccountQueryRs(accountList)
                Return accountList

            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

        Catch ex As Exception
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Account)
        End Try
    End Function
    ''' <summary>
    ''' GetAccountsByFullNames
    ''' </summary>
    Public Function GetAccountsByFullNames(ByVal FullName As String,
                                     Optional FullNames As List(Of String) = Nothing,
                                     Optional ByRef errorMsg As String = "") As List(Of Account)
        ' Returns the accounts matching the given full names, failing in the same ways as the
        ' other query methods.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                Return New List(Of Account)
            End If
            accountList = New List(Of Account)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If
            Dim _orderList As New List(Of String)
            ' As with ListIDs, a copy of the caller's FullNames list gets FullName appended. An
            ' empty name is still sent, and duplicates are kept.
            If Not IsNothing(FullNames) Then
                _orderList = New List(Of String)(FullNames)
            End If
            If Not IsNothing(FullName) Then
                _orderList.Add(FullName)
            End If

            'INITIALIZE XML
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("AccountQueryRq", "", "", "")
                ' Each name becomes one FullName element. With FullNames as Nothing and FullName
                ' "Checking", the request carries exactly one element.
                For Each _FullName As String In _orderList
                    .CreateElement("FullName", _FullName)
                Next
                .EndAggregate("AccountQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkAccountQueryRs(accountList)
                Return accountList

            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

        Catch ex As Exception
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Account)
        End Try
    End Function
    ''' <summary>
    ''' GetAccountsByDateRange
    ''' </summary>
    Public Function GetAccountsByDateRange(ByVal FromModifiedDate As Date,
                                                  ByVal ToModifiedDate As Date,
                                                  Optional ByRef errorMsg As String = "") As List(Of Account)
        ' Returns accounts filtered by FromModifiedDate and ToModifiedDate. The range is validated
        ' before any request is built.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                Return New List(Of Account)
            End If

            ' Equal bounds are rejected as well: From and To set to the same instant return an
            ' empty list with the error, without contacting QuickBooks.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Account table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Account)
            End If

            ' accountList is reset only after the range check passes, so a rejected range leaves
            ' the previous results in accountList.
            accountList = New List(Of Account)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If

            'INITIALIZE XML
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("AccountQueryRq", "", "", "")
                ' Each date is turned to text with Date.ToString, which follows the current
                ' culture, and that text is handed to QBFormatDate to build the element value.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("AccountQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkAccountQueryRs(accountList)
                Return accountList

            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

        Catch ex As Exception
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Account)
        End Try
    End Function
    ''' <summary>
    ''' GetAccountByName
    ''' </summary>
    Public Function GetAccountByName(ByVal Name As String,
                           ByVal MatchCriterion As Enumerations.qbMatchCriterion,
                           Optional ByRef errorMsg As String = "") As List(Of Account)
        ' Returns accounts whose name matches Name under the given MatchCriterion, using a
        ' NameFilter aggregate inside the query.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                Return New List(Of Account)
            End If

            accountList = New List(Of Account)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If

            'INITIALIZE XML
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("AccountQueryRq", "", "", "")
                ' NameFilter is nested inside AccountQueryRq, with MatchCriterion written before
                ' Name. The criterion is mapped through gEnum, and Name is sent as given, even
                ' when empty.
                .OpenAggregateOnly("NameFilter", "", "", "")
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                .CreateElement("Name", Name)
                .EndAggregate("NameFilter")
                .EndAggregate("AccountQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkAccountQueryRs(accountList)
                Return accountList

            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

        Catch ex As Exception
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Account)
        End Try
    End Function
    ''' <summary>
    ''' GetAccountByNameRange
    ''' </summary>
    Public Function GetAccountByNameRange(ByVal FromName As String,
                                           ByVal ToName As String,
                                           Optional ByRef errorMsg As String = "") As List(Of Account)
        ' Returns accounts inside a name range, built as a NameRangeFilter aggregate within the
        ' query.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                Return New List(Of Account)
            End If

            accountList = New List(Of Account)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If

            'INITIALIZE XML
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("AccountQueryRq", "", "", "")
                ' No order check is made between FromName and ToName, unlike the date range. An
                ' empty bound is left out, so that end of the range stays open.
                .OpenAggregateOnly("NameRangeFilter", "", "", "")
                ' With FromName "A" and ToName "", only FromName is written. With both empty, the
                ' filter aggregate is sent with nothing inside it.
                If FromName <> "" Then .CreateElement("FromName", FromName)
                If ToName <> "" Then .CreateElement("ToName", ToName)
                .EndAggregate("NameRangeFilter")
                .EndAggregate("AccountQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkAccountQueryRs(accountList)
                Return accountList

            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

        Catch ex As Exception
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Account)
        End Try
    End Function
    ''' <summary>
    ''' GetAccountByAccountType
    ''' </summary>
    Public Function GetAccountByAccountType(ByVal AccountType As Enumerations.qbAccountType,
                                           Optional ByVal AccountTypes As List(Of Enumerations.qbAccountType) = Nothing,
                                           Optional ByRef errorMsg As String = "") As List(Of Account)
        ' Returns accounts of the given type together with any types listed in AccountTypes.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                Return New List(Of Account)
            End If

            accountList = New List(Of Account)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If

            Dim _accountTypeslist As New List(Of Enumerations.qbAccountType)
            If Not IsNothing(AccountTypes) Then
                _accountTypeslist = AccountTypes
            End If
            If Not IsNothing(AccountType) Then
                _accountTypeslist.Add(AccountType)
            End If

            'INITIALIZE XML
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("AccountQueryRq", "", "", "")
                For Each _AccountType As Enumerations.qbAccountType In _accountTypeslist
                    ' Each type is mapped through gEnum to its qbXML tag and written as its own
                    ' AccountType element: the AccountTypes entries first, then AccountType.
                    .CreateElement("AccountType", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbAccountType).GetEnumXMLtagByCode(_AccountType))
                Next
                .EndAggregate("AccountQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkAccountQueryRs(accountList)
                Return accountList

            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

        Catch ex As Exception
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Account)
        End Try
    End Function
    ''' <summary>
    ''' GetProfitAndLostAccounts
    ''' </summary>
    Public Function GetProfitAndLostAccounts(Optional ByRef errorMsg As String = "") As List(Of Account)
        ' Returns accounts of the five profit-and-loss types written below; the caller supplies
        ' nothing but errorMsg.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                Return New List(Of Account)
            End If

            accountList = New List(Of Account)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If

            'INITIALIZE XML
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("AccountQueryRq", "", "", "")
                ' These tag texts are written literally instead of being mapped through gEnum, so
                ' each must match a qbXML AccountType value exactly.
                .CreateElement("AccountType", "CostOfGoodsSold")
                .CreateElement("AccountType", "Expense")
                .CreateElement("AccountType", "Income")
                .CreateElement("AccountType", "OtherExpense")
                .CreateElement("AccountType", "OtherIncome")
                .EndAggregate("AccountQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkAccountQueryRs(accountList)
                Return accountList

            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Account)
            End If

        Catch ex As Exception
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Account)
        End Try
    End Function
    ''' <summary>
    ''' AddToAccountList
    ''' </summary>
    Public Function AddToAccountList(ByVal _ListID As String,
                                     ByVal _Name As String,
                                     Optional ByVal _TimeCreated As String = "",
                                     Optional ByVal _TimeModified As String = "",
                                     Optional ByVal _EditSequence As String = "",
                                     Optional ByVal _FullName As String = "",
                                     Optional ByVal _IsActive As String = "",
                                     Optional ByVal _ParentRef_ListID As String = "",
                                     Optional ByVal _ParentRef_FullName As String = "",
                                     Optional ByVal _Sublevel As String = "",
                                     Optional ByVal _AccountType As String = "",
                                     Optional ByVal _IsTaxAccount As String = "",
                                     Optional ByVal _SpecialAccountType As String = "",
                                     Optional ByVal _AccountNumber As String = "",
                                     Optional ByVal _BankNumber As String = "",
                                     Optional ByVal _Desc As String = "",
                                     Optional ByVal _Balance As String = "",
                                     Optional ByVal _TotalBalance As String = "",
                                     Optional ByVal _OpenBalance As String = "",
                                     Optional ByVal _OpenBalanceDate As String = "",
                                     Optional ByVal _CashFlowClassification As String = "",
                                     Optional ByVal _SalesTaxCodeRef_ListID As String = "",
                                     Optional ByVal _SalesTaxCodeRef_FullName As String = "",
                                     Optional ByVal _TaxLineID As String = "",
                                     Optional ByVal _TaxLineName As String = "",
                                     Optional ByVal _CurrencyRef_ListID As String = "",
                                     Optional ByVal _CurrencyRef_FullName As String = "",
                                     Optional ByVal _UserData As String = "",
                                     Optional ByVal _Operation As String = "",
                                     Optional ByRef errorMsg As String = "") As Account
        ' Builds an Account from plain strings, appends it to the current accountList and returns
        ' it. No field is checked or converted. If an exception occurs, ErrorEvent is raised and a
        ' blank Account is returned that is not in the list.
        Try
            Dim _temp As New Account
            With _temp
                .ListID = _ListID
                .Name = _Name
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .FullName = _FullName
                .IsActive = _IsActive
                .ParentRef_ListID = _ParentRef_ListID
                .ParentRef_FullName = _ParentRef_FullName
                .Sublevel = _Sublevel
                .AccountType = _AccountType
                .IsTaxAccount = _IsTaxAccount
                .SpecialAccountType = _SpecialAccountType
                .AccountNumber = _AccountNumber
                .BankNumber = _BankNumber
                .Desc = _Desc
                .Balance = _Balance
                .TotalBalance = _TotalBalance
                .OpenBalance = _OpenBalance
                .OpenBalanceDate = _OpenBalanceDate
                .CashFlowClassification = _CashFlowClassification
                .SalesTaxCodeRef_ListID = _SalesTaxCodeRef_ListID
                .SalesTaxCodeRef_FullName = _SalesTaxCodeRef_FullName
                .TaxLineID = _TaxLineID
                .TaxLineName = _TaxLineName
                .CurrencyRef_ListID = _CurrencyRef_ListID
                .CurrencyRef_FullName = _CurrencyRef_FullName
                .UserData = _UserData
                .Operation = _Operation
            End With
            ' accountList is whatever list the last query, populate or refresh left behind, so the
            ' new record joins those results.
            accountList.Add(_temp)
            Return _temp
        Catch ex As Exception
            errorMsg = ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return New Account
        End Try
    End Function
    ''' <summary>
    ''' UpdateQuickBooks
    ''' </summary>
    Public Function UpdateQuickBooks(ByVal _Account As Account, Optional ByVal _AccountList As List(Of Account) = Nothing) As List(Of Account)
        ' Sends each record's Operation to QuickBooks in turn and returns the accounts parsed from
        ' add and update replies. Delete replies add nothing to the result. Failures inside the
        ' loop go to errorList without an ErrorEvent; only a failure outside the loop also raises
        ' ErrorEvent.
        Try
            If Not gConnected Then
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                Return New List(Of Account)
            End If
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If
            ' _retList collects parsed replies only; this method does not touch accountList
            ' directly.
            Dim _retList As New List(Of Account)
            ' _requestID starts at 1 and grows by one per record whatever the outcome, so the
            ' third record is sent with ID 3 even if the first two failed.
            Dim _requestID As Integer = 1
            Dim _accountListtoUpdate As New List(Of Account)
            ' A copy of the caller's list is used, so _Account is not appended to it; it is
            ' processed last.
            If Not IsNothing(_AccountList) Then
                _accountListtoUpdate = New List(Of Account)(_AccountList)
            End If
            If Not IsNothing(_Account) Then
                _accountListtoUpdate.Add(_Account)
            End If

            For Each _tempAccount As Account In _accountListtoUpdate
                Try
                    ' The shared reply globals are cleared for each record, so the checks below
                    ' see only this record's request and not a value left by the record before it.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' gUserData holds the caller's UserData while this record is sent, because
                    ' WalkAccountRet does not read UserData. It is put back on the parsed record
                    ' below.
                    gUserData = _tempAccount.UserData
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' A cancel in the middle of the loop returns an empty list, dropping
                        ' records already parsed. Requests already sent are not undone here.
                        Return New List(Of Account)
                    End If
                    ' Operation is lower-cased before comparing, so "Delete" and "DELETE" also
                    ' match. An Operation that matches none of the three values sends nothing and
                    ' adds nothing to the result.
                    If LCase(_tempAccount.Operation) = "delete" Then
                        ' A delete is sent and the loop moves on. Its outcome is neither checked
                        ' nor recorded in this loop.
                        DeleteListRecordFromQB(_tempAccount.ListID, TableNameQB)
                        _requestID += 1
                        Continue For
                    End If

                    ' Add and update are separate tests rather than an ElseIf chain, but an
                    ' Operation can equal only one of them.
                    If LCase(_tempAccount.Operation) = "add" Then
                        AddSetRecords(_tempAccount, _requestID)
                    End If
                    If LCase(_tempAccount.Operation) = "update" Then
                        UpdateRecords(_tempAccount, _requestID)
                    End If
                    ' A QuickBooks error or a failed status is logged to errorList under its
                    ' ListID, and its reply is not parsed. An empty reply with no error means
                    ' nothing was sent and the error is already recorded.
                    If gResponseQBError <> "" Or (gResponse <> "" And gStatusCode <> "0") Then
                        NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, _tempAccount.ListID, errorList)
                        _requestID += 1
                        Continue For
                    End If
                    ' WalkAccountQueryRs is told which reply element to read: AccountAddRs for an
                    ' add, AccountModRs for an update.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        WalkAccountQueryRs(_retList, gResponse, LCase(_tempAccount.Operation) = "add", LCase(_tempAccount.Operation) = "update")
                        ' The record just parsed is the last one in _retList; it receives the
                        ' UserData saved in gUserData above.
                        _retList(_retList.Count - 1).UserData = gUserData
                    End If
                    _requestID += 1
                Catch ex As Exception
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, _tempAccount.ListID, errorList)
                    _requestID += 1
                End Try
            Next
            Return _retList

        Catch ex As Exception
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Account)
        End Try
    End Function
    ''' <summary>
    ''' AddSetRecords
    ''' </summary>
    Private Sub AddSetRecords(ByVal _tempAccount As Account, ByVal _requestID As Integer)
        ' Validates, builds and sends one add request for UpdateQuickBooks, leaving the outcome in
        ' the reply globals that UpdateQuickBooks checks next. A build error is passed back
        ' through gResponseQBError. An exception is recorded in errorList here.
        Try
            Dim _errormsg As String = ""
            ' CheckBeforeSend_AddRq returns an empty string when the record may be sent; otherwise
            ' it returns the reason.
            _errormsg = _tempAccount.CheckBeforeSend_AddRq()
            If _errormsg = "" Then
                ' The header, record body and footer are written in this order into the shared
                ' gXmlBuilder, and _requestID goes into the header. The send below takes whatever
                ' the builder then holds.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' BuildXml_AddRq writes the record body into the builder and returns error text,
                ' which is empty when the body was built.
                Dim _errorInRec As String = _tempAccount.BuildXml_AddRq
                If _errorInRec <> "" Then
                    gResponseQBError = _errorInRec
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                ' Reads the add reply status into gStatusCode, gStatusSeverity and gStatusMessage,
                ' which are copied to the public fields next.
                GetAttributesFromAddRs(TableNameQB)
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                ' A validation failure leaves gResponse empty, and this is its only error entry.
                NewError(TableNameQB, "AddRecords", _errormsg, _tempAccount.ListID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempAccount.ListID, errorList)
        End Try
    End Sub
    ''' <summary>
    ''' UpdateRecords
    ''' </summary>
    Private Sub UpdateRecords(ByVal _tempAccount As Account, ByVal _requestID As Integer)
        ' Modify counterpart of AddSetRecords: validates the record, then builds and sends a
        ' modify request, resending while the reply status is 3200. A build error goes back
        ' through gResponseQBError.
        Try
            Dim _errormsg As String = ""
            Dim _ModErrorMsg As String = ""
            ' CheckBeforeSend_ModRq follows the same contract as the add check: an empty string
            ' means the record may be sent.
            _errormsg = _tempAccount.CheckBeforeSend_ModRq()
            If _errormsg = "" Then

                ' Each pass rebuilds the whole request, because the EditSequence written into it
                ' may have changed. Status 3200 is handled by reading the AccountRet in the reply
                ' and copying its EditSequence into the record. The loop ends only on another
                ' status, a build error or an exception. For example, the record holds
                ' EditSequence "10" and the first reply has status 3200 with EditSequence "12", so
                ' the second send carries "12".
                Do While True
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _ModErrorMsg = _tempAccount.BuildXml_ModRq()
                    If _ModErrorMsg <> "" Then
                        gResponseQBError = _ModErrorMsg
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest

                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode = "3200" Then
                        Dim _mytempList As New List(Of Account)
                        WalkAccountQueryRs(_mytempList, gResponse, False, True)
                        _tempAccount.EditSequence = _mytempList.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                ' The status is copied after the loop, so these fields show the final reply and
                ' never an intermediate 3200.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "UpdateRecords", _errormsg, _tempAccount.ListID, errorList)
                Exit Sub
            End If
        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempAccount.ListID, errorList)
        End Try
    End Sub
    ''' <summary>
    ''' DeleteAccountFromQuickBooksByListID
    ''' </summary>
    Public Function DeleteAccountFromQuickBooksByListID(ByVal ListID As String,
                                                     Optional ByRef errorMsg As String = "") As Boolean
        ' Returns True only when the delete reply status is "0". errorMsg is set on every failure.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Account table: Error: No QuickBooks connection was found")
                Return False
            End If
            ' gError is cleared first, so an error left by an earlier call cannot fail this
            ' delete.
            gError = ""
            ' DeleteListRecordFromQB sends the delete for this ListID and table and leaves its
            ' outcome in the globals tested below.
            DeleteListRecordFromQB(ListID, TableNameQB)
            ' Three checks run in order: a send error in gError, a QuickBooks error in
            ' gResponseQBError, then the reply status.
            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted.ListID: " & ListID)
                Return True
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Account table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
        Catch ex As Exception
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Account table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Populate
    ''' </summary>
    Public Function Populate() As Boolean
        ' Full load from QuickBooks into the database: counts records, queries them, parses them
        ' into accountList and writes them out. Returns True only when the write runs to the end
        ' without a cancel. An empty table, a failed query, a missing connection and an exception
        ' all return False and are told apart only in the log.
        Try
            glog.LogEntry(gInfo, "Populating Account Table.", gMyName)

            RaiseEvent StatusEvent("Populating Account Table.")
            ' gRecordSent restarts at 0 so that RecordEvent counts from the first row of this run.
            gRecordSent = 0
            accountList = New List(Of Account)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Fills gRetCount. A count of "0" skips the query entirely and falls through to the
            ' status-message check at the end.
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.Account)
            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Sends the full query for this table, leaving the reply in gResponse for the
                ' checks below.
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.Account)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply is logged as an error with gStatusMessage and returns False
                ' without raising ErrorEvent.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Account: " & gStatusMessage, gMyName)
                    Return False
                End If

                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    ' TracePopulateSave is called before parsing, while gResponse still holds the
                    ' reply.
                    TracePopulateSave(TableNameQB)

                    WalkAccountQueryRs(accountList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gtotalRecord becomes the parsed count, the total that RecordEvent reports
                    ' during the write. gRecordSent is reset again so progress starts at the first
                    ' row.
                    gtotalRecord = accountList.Count
                    gRecordSent = 0
                    ' AppendStartQuery and AppendEndQuery bracket the database write for
                    ' TableNameDB. The end call runs only when the write finishes without a
                    ' cancel.
                    AppendStartQuery(TableNameDB)
                    ' A missing database connection raises CancelEvent rather than ErrorEvent, so
                    ' listeners see it as a stop.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Account Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gAppendData "del" empties the table before writing: with
                    ' gCreateTablesFromScratch the table is created again, otherwise all its rows
                    ' are deleted. Any other gAppendData value keeps the existing rows, and the
                    ' populate routines then update or insert.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' Writes accountList through the routine for the configured database type.
                    ' Rows that fail are logged one by one and do not stop the rest.
                    SendResponseToDatabase()
                    ' A cancel seen during the write returns False without AppendEndQuery. The
                    ' populate routine has already raised CancelEvent if it stopped on the flag.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)

                    Return True
                End If
            End If

            ' Reached when the count was "0" or the status was not "0". The exact no-match message
            ' is logged as a warning and any other message as an error; both return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Account is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating Account Table. " & gStatusMessage, gMyName)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Account  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Populating", ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' RefreshFromQB
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        ' Incremental update of the database. It first removes rows for accounts QuickBooks lists
        ' as deleted, then fetches the accounts the refresh request returns and writes them over
        ' their rows. Returns True only when the write finishes without a cancel.
        Try
            glog.LogEntry(gInfo, "Refreshing Account Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing Account Table.")
            gRecordSent = 0
            accountList = New List(Of Account)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'HANDLES DELETED LIST
            HandlesDeletedListFromQB()

            ' The deleted-list step before this catches its own errors, so a failure there does
            ' not stop this query.
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.Account)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "Account: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                ' TraceRefreshSave runs before parsing, while gResponse still holds the refresh
                ' reply.
                TraceRefreshSave(TableNameQB)

                WalkAccountQueryRs(accountList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' gtotalRecord is set to the parsed count so that RecordEvent shows progress
                ' against the records actually returned.
                gtotalRecord = accountList.Count
                gRecordSent = 0
                ' Unlike Populate, no table is emptied here, so existing rows are matched through
                ' the ListID lookup that this flag turns on. SendResponseToDatabase catches its
                ' own exceptions, so the flag is set back to False after it returns.
                mRefreshing = True
                SendResponseToDatabase()
                mRefreshing = False

                If gCancel Then
                    Return False
                End If
                Return True
            Else
                ' Both no-match texts are logged as information rather than errors, because, as
                ' the log text says, an empty refresh means nothing changed. The second form
                ' carries the table prefix.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "Account table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                    Return False
                ElseIf gStatusMessage = "Account table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Refreshing Account table. " & gStatusMessage, gMyName)
                    Return False
                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Account table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Refreshing", ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' HandlesDeletedListFromQB
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        ' Asks QuickBooks for the deleted accounts and removes each matching database row by
        ' ListID. A status other than "0" skips the deletes without logging. An exception is
        ' logged and recorded but not raised, so RefreshFromQB carries on.
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, Enumerations.qbTableName.Account)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' Parses the reply into the shared gListDeletedRetList, which the loop below
                ' walks.
                WalkListDeletedRetQueryRs()
                Dim _IsDeletedFromList As Boolean = False
                For Each _listDDeleted As ListDeletedRet In gListDeletedRetList
                    ' _IsDeletedFromList is read after each call, and the entry's PrintData is
                    ' logged only when it is True.
                    DeleteListRecordFromDB(TableNameDB, _listDDeleted.ListID, _IsDeletedFromList)
                    If _IsDeletedFromList Then
                        glog.LogEntry(gInfo, _listDDeleted.PrintData, "ListDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Account table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' UpdateQB
    ''' </summary>
    Public Function UpdateQB() As Boolean

        ' Pushes database changes to QuickBooks. It loads the rows marked for update, add and
        ' delete, sends each by its Operation, then saves the request and reply trace. Returns
        ' True once the loop ends, even if single records failed; those failures are logged and
        ' recorded through NewError.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Account table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. Account table.")
            gRecordSent = 0
            Dim _requestID As Integer = 1
            ' The trace lists are reset so that TraceUpdateSave writes only this run's request and
            ' reply pairs, each keyed by ListID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            accountListToUpd = New List(Of Account)

            'Find records to be modified
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _acct As New Account
                    ' SetDataFromDB copies the current row into the Account; the Operation value
                    ' tested later comes from this copy.
                    _acct.SetDataFromDB(dataReaderObject)
                    accountListToUpd.Add(_acct)
                End While
                dataReaderObject.Close()
            End If

            ' The add reader is opened before the cancel check, so the check closes it on the way
            ' out.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            If gCancel Then
                If dataReaderObject IsNot Nothing Then dataReaderObject.Close()
                RaiseEvent CancelEvent()
                Return False
            End If

            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _acct As New Account
                    _acct.SetDataFromDB(dataReaderObject)
                    accountListToUpd.Add(_acct)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _acct As New Account
                    _acct.SetDataFromDB(dataReaderObject)
                    accountListToUpd.Add(_acct)
                End While
                dataReaderObject.Close()
            End If
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'updates GlobalVariable.gRecordXXXXCount
            GlobalVariable.gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            ' These totals, like gRecordAddCount above, come from the table entry for
            ' gCurrentTableNameDB rather than from the rows just read. They serve as the totals in
            ' each operation's RecordEvent.
            GlobalVariable.gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            GlobalVariable.gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount

            ' Records are processed in list order: update rows, then add rows, then delete rows.
            ' Each is dispatched by its own Operation value, compared case-sensitively here,
            ' unlike in UpdateQuickBooks.
            For Each _temp As Account In accountListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are per-record globals: the helpers use the
                    ' first as the error key and the second to restore UserData on refreshed rows.
                    gIDKEYUpdating = _temp.ListID
                    gUserData = _temp.UserData

                    If _temp.Operation = "delete" Then
                        DeleteRecords(_temp)
                    End If

                    If _temp.Operation = "add" Then
                        AddRecords(_temp, _requestID)
                    End If

                    If _temp.Operation = "update" Then
                        ModRecords(_temp, _requestID)
                    End If
                    ' _requestID grows once per record, whatever its Operation or outcome.
                    _requestID += 1
                Catch ex As Exception
                    ' A record that throws still advances _requestID and is logged under its
                    ' ListID before the loop moves on.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Account table. ListID:" & _temp.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, _temp.ListID)
                    Continue For
                End Try

                ' Cancel is checked after each record, so a cancel stops before the next record
                ' and skips TraceUpdateSave.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next


            ' TraceUpdateSave writes the request and reply pairs gathered by DeleteRecords,
            ' AddRecords and ModRecords.
            TraceUpdateSave(TableNameQB)


            Return True

        Catch ex As Exception
            ' Closes a reader left open when an exception occurs in the middle of a read.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Account table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' DeleteRecords
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempAccount As Account)
        ' Deletes one record in QuickBooks for UpdateQB. If the delete succeeds and
        ' gRefreshDatabase is set, its database row is deleted too.
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            DeleteListRecordFromQB(_tempAccount.ListID, TableNameQB)
            ' The request and reply are traced under the record's ListID. The reply text joins
            ' gResponse and gResponseQBError, so whichever one is set is kept.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempAccount.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempAccount.ListID, gResponse & gResponseQBError))
            ' Only status "0" counts as deleted. For example, if gRecordDeleted was 1 and
            ' gRecordDeleteCount is 4, this success raises RecordEvent(2, 4).
            If gStatusCode = "0" Then
                GlobalVariable.gRecordDeleted += 1
                RaiseEvent RecordEvent(GlobalVariable.gRecordDeleted, GlobalVariable.gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempAccount.ListID, gMyName)
                ' gRefreshDatabase decides whether QuickBooks changes are mirrored into the
                ' database; without it, only a warning is logged.
                If GlobalVariable.gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempAccount.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempAccount.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                ' The failure is recorded under gIDKEYUpdating, which UpdateQB set to this ListID.
                ' SetOperationFieldListID is then called for the row, as in the add and modify
                ' failure paths.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Account. Record: " & _tempAccount.ListID & ". " & gStatusMessage, gMyName)
                SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Account table. ListID:" & _tempAccount.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try


    End Sub
    ''' <summary>
    ''' AddRecords
    ''' </summary>
    Private Sub AddRecords(ByVal _tempAccount As Account, ByVal _requestID As Integer)
        ' Adds one database record to QuickBooks for UpdateQB and traces the exchange. When
        ' gRefreshDatabase is set, it replaces the local row with the record QuickBooks returned.
        Dim _errormsg As String = ""
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            _errormsg = ""

            _errormsg = _tempAccount.CheckBeforeSend_AddRq()
            If _errormsg = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A body that fails to build ends the sub before anything is sent or traced.
                If _tempAccount.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult holds the QuickBooks error text when there is one, otherwise
                ' the reply severity. A refreshed add later overwrites it with "Added".
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempAccount.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempAccount.ListID, gResponse & gResponseQBError))
                ' Success needs a non-empty reply and a severity other than "Error", so a reply
                ' with severity "Warning" still counts as added.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    GlobalVariable.gRecordAdded += 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordAdded, GlobalVariable.gRecordAddCount)
                    If GlobalVariable.gRefreshDatabase Then
                        Dim _IsDeletedFromList As Boolean = False
                        ' accountList is replaced by the parsed add reply, because
                        ' SendResponseToDatabase writes whatever accountList holds.
                        accountList = New List(Of Account)
                        WalkAccountQueryRs(accountList, gResponse, True)
                        ' The account is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ListID is marked so that it is not added again.
                        If accountList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                        accountList.First.UserData = gUserData
                        ' The row under the local ListID is deleted, and the reply record,
                        ' carrying the ListID QuickBooks assigned, is written in its place. For
                        ' example, a row kept locally as "TMP-1" that comes back as "800000A1"
                        ' loses its TMP-1 row and gains an 800000A1 row.
                        DeleteListRecordFromDB(TableNameDB, _tempAccount.ListID, _IsDeletedFromList)
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        ' SetOperationFieldListID is called with the new ListID, so it acts on the
                        ' row just written.
                        SetOperationFieldListID(TableNameDB, accountList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else

                    ' On failure the status message is recorded, and the local row is passed to
                    ' SetOperationFieldListID under its own ListID.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Account. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' No request was built for this record, so the trace gets an empty request,
                ' paired with the validation message.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempAccount.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempAccount.ListID, _errormsg))
                glog.LogEntry(gError, "Account table. ListID: " & _tempAccount.ListID & ". Error . " & _errormsg, gMyName)
                NewError(TableNameQB, "AddRecords", _errormsg, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Account table. ListID:" & _tempAccount.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' ModRecords
    ''' </summary>
    Private Sub ModRecords(ByVal _tempAccount As Account, ByVal _requestID As Integer)
        ' Modifies one record in QuickBooks for UpdateQB, resending while the reply status is
        ' 3200. It then traces the exchange and, when gRefreshDatabase is set, writes the returned
        ' record over its database row.
        Dim _errormsg As String = ""
        Dim _ModErrorMsg As String = ""
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            _errormsg = ""
            _ModErrorMsg = ""

            _errormsg = _tempAccount.CheckBeforeSend_ModRq()
            If _errormsg = "" Then
                ' Same loop as UpdateRecords: each 3200 reply supplies a fresh EditSequence, and
                ' the request is rebuilt with it before resending.
                Do While True
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' A body that fails to build leaves the sub before the send, with no trace
                    ' entry.
                    If _tempAccount.BuildXml_ModRq() <> "" Then
                        Exit Sub
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest

                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode = "3200" Then
                        Dim _mytempList As New List(Of Account)
                        WalkAccountQueryRs(_mytempList, gResponse, False, True)
                        _tempAccount.EditSequence = _mytempList.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The request traced is the one in gXmlBuilder after the loop, which is the last
                ' one sent after any resends.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempAccount.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempAccount.ListID, gResponse & gResponseQBError))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    GlobalVariable.gRecordUpdated += 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordUpdated, GlobalVariable.gRecordUpdateCount)
                    ' gOperationResult becomes "Updated" on any success, whether or not the
                    ' database is refreshed.
                    gOperationResult = "Updated"
                    If GlobalVariable.gRefreshDatabase Then
                        ' The modify reply replaces accountList. Its ListID matches the existing
                        ' row, so the write updates that row in place whenever the ListID lookup
                        ' runs.
                        accountList = New List(Of Account)
                        WalkAccountQueryRs(accountList, gResponse, False, True)
                        ' UserData is restored from gUserData because the reply parser does not
                        ' fill it.
                        accountList.First.UserData = gUserData
                        SendResponseToDatabase()
                        SetOperationFieldListID(TableNameDB, accountList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else

                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Account. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' A validation failure is traced with an empty request and the validation text as
                ' the reply, as in AddRecords.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempAccount.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempAccount.ListID, _errormsg))
                glog.LogEntry(gError, "Account table. ListID: " & _tempAccount.ListID & ". Error . " & _errormsg, gMyName)
                NewError(TableNameQB, "ModRecords", _errormsg, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Account table. ListID:" & _tempAccount.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' SendResponseToDatabase
    ''' </summary>
    Private Sub SendResponseToDatabase()
        ' Writes the current accountList; Populate, RefreshFromQB, AddRecords and ModRecords each
        ' fill accountList just before calling it. Errors are caught here, so callers carry on
        ' after a failed write.
        Try
            ' Writes accountList to the database type named in gDatabaseSchema. SQL Server and
            ' Azure share one routine. Any other type writes nothing and raises no error.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Account Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' AccessPopulate
    ''' </summary>
    Private Sub AccessPopulate()
        ' Writes each record of accountList to Access through OleDb, one command per row. A row is
        ' updated when a ListID lookup finds it and inserted otherwise. A failing row is logged
        ' and recorded, and the loop moves on.
        Dim _sql As String = "", _sqlCommand As String = "", _sqlFields As String = "", _sqlValues As String = ""
        ' _count is set only when the lookup runs. If the lookup does not run for any row, _count
        ' stays 0 and every row is inserted.
        Dim _count As Object = 0

        For Each _temp As Account In accountList
            Try
                ' A cancel raises CancelEvent and leaves the loop; rows already written stay in
                ' the table.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' gRecordSent counts rows attempted, including rows that fail below.
                gRecordSent += 1
                _sqlCommand = ""
                RaiseEvent StatusEvent("Sending to database: Account")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup runs when UserData is supported, when gAppendData is empty, or during
                ' a refresh; otherwise rows go straight to INSERT.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    _sql = "SELECT COUNT(*) FROM account WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(_sql, oConnAccess)
                    ' If(_temp.ListID, "") sends an empty string when ListID is Nothing.
                    commandAccess.Parameters.AddWithValue("@ListID", If(_temp.ListID, ""))
                    _count = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If

                ' _count is an Object holding the scalar result and is compared to 0 through late
                ' binding. A count of 1 or more takes the UPDATE branch.
                If _count > 0 Then 'record exists/update
                    _sqlCommand = "UPDATE account Set "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' Only non-empty fields are set, so an empty value in the record leaves
                        ' its column unchanged. Text fields are sent as they are; dates, booleans
                        ' and integers are converted first, and a failed conversion skips the row
                        ' through the catch.
                        If _temp.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the text using the current culture.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_temp.TimeCreated))
                            _sqlCommand += "TimeCreated =@TimeCreated"
                        End If
                        If _temp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_temp.TimeModified))
                            _sqlCommand += ",TimeModified=@TimeModified"
                        End If
                        If _temp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _temp.EditSequence)
                            _sqlCommand += ",EditSequence=@EditSequence"
                        End If
                        If _temp.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _temp.Name)
                            _sqlCommand += ",Name=@Name"
                        End If
                        If _temp.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _temp.FullName)
                            _sqlCommand += ",FullName=@FullName"
                        End If
                        If _temp.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case.
                            ' Other text throws, and the row is skipped through the catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_temp.IsActive))
                            _sqlCommand += ",IsActive=@IsActive"
                        End If
                        If _temp.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _temp.ParentRef_ListID)
                            _sqlCommand += ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If _temp.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _temp.ParentRef_FullName)
                            _sqlCommand += ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If _temp.Sublevel <> "" Then
                            ' Int32.Parse throws on non-numeric text; the empty case is already
                            ' excluded by the test above.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_temp.Sublevel))
                            _sqlCommand += ",Sublevel=@Sublevel"
                        End If
                        If _temp.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", _temp.AccountType)
                            _sqlCommand += ",AccountType=@AccountType"
                        End If
                        If _temp.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _temp.AccountNumber)
                            _sqlCommand += ",AccountNumber=@AccountNumber"
                        End If
                        If _temp.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", _temp.BankNumber)
                            _sqlCommand += ",BankNumber=@BankNumber"
                        End If
                        If _temp.Desc <> "" Then
                            ' DESC is a reserved word, so the column is written as [Desc], and the
                            ' parameter gets a separate name, @FooDesc.
                            .Parameters.AddWithValue("@FooDesc", _temp.Desc)
                            _sqlCommand += ",[Desc]=@FooDesc"
                        End If
                        If _temp.Balance <> "" Then
                            ' Convert.ToDecimal reads the text with the invariant culture's number
                            ' format.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(_temp.Balance, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommand += ",Balance=@Balance"
                        End If
                        If _temp.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(_temp.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommand += ",TotalBalance=@TotalBalance"
                        End If
                        If _temp.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", _temp.CashFlowClassification)
                            _sqlCommand += ",CashFlowClassification=@CashFlowClassification"
                        End If
                        If _temp.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", _temp.SpecialAccountType)
                            _sqlCommand += ",SpecialAccountType=@SpecialAccountType"
                        End If
                        If _temp.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _temp.SalesTaxCodeRef_ListID)
                            _sqlCommand += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If _temp.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _temp.SalesTaxCodeRef_FullName)
                            _sqlCommand += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If _temp.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(_temp.IsTaxAccount))
                            _sqlCommand += ",IsTaxAccount=@IsTaxAccount"
                        End If
                        If _temp.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(_temp.TaxLineID))
                            _sqlCommand += ",TaxLineID=@TaxLineID"
                        End If
                        If _temp.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", _temp.TaxLineName)
                            _sqlCommand += ",TaxLineName=@TaxLineName"
                        End If
                        If _temp.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _temp.CurrencyRef_ListID)
                            _sqlCommand += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If _temp.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _temp.CurrencyRef_FullName)
                            _sqlCommand += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' LSData is cleared on every update; the INSERT branch below does not set
                        ' it.
                        .Parameters.AddWithValue("@LSData", "")
                        _sqlCommand += ",LSData=@LSData"
                        If _temp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _temp.UserData)
                            _sqlCommand += ",UserData=@UserData"
                        End If
                        ' OleDb binds parameters by position, not by name. @ListID is therefore
                        ' added last to match the WHERE placeholder at the end, just as each SET
                        ' parameter above is added in the order of its text.
                        .Parameters.AddWithValue("@ListID", If(_temp.ListID, ""))
                        _sqlCommand += " WHERE ListID=@ListID"
                        ' Removes the leading comma left when TimeCreated is empty: "UPDATE
                        ' account Set ,TimeModified=..." becomes "UPDATE account Set
                        ' TimeModified=...". LSData is always added, so the SET list is never
                        ' empty.
                        _sqlCommand = _sqlCommand.Replace("UPDATE account Set ,", "UPDATE account Set ")

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated counts statements run, whether or not a row actually changed.
                    GlobalVariable.gRowsUpdated += 1
                Else 'record does not exists/insert

                    _sqlFields = ""
                    _sqlValues = ""
                    _sqlCommand = "INSERT INTO account ( "

                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is the only column written without a leading comma; every later
                        ' field starts with one.
                        If _temp.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _temp.ListID)
                            _sqlFields += "ListID"
                            _sqlValues += "@ListID"
                        End If
                        If _temp.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_temp.TimeCreated))
                            _sqlFields += ",TimeCreated"
                            _sqlValues += ",@TimeCreated"
                        End If
                        If _temp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_temp.TimeModified))
                            _sqlFields += ",TimeModified"
                            _sqlValues += ",@TimeModified"
                        End If
                        If _temp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _temp.EditSequence)
                            _sqlFields += ",EditSequence"
                            _sqlValues += ",@EditSequence"
                        End If
                        If _temp.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _temp.Name)
                            _sqlFields += ",Name"
                            _sqlValues += ",@Name"
                        End If
                        If _temp.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _temp.FullName)
                            _sqlFields += ",FullName"
                            _sqlValues += ",@FullName"
                        End If
                        If _temp.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_temp.IsActive))
                            _sqlFields += ",IsActive"
                            _sqlValues += ",@IsActive"
                        End If
                        If _temp.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _temp.ParentRef_ListID)
                            _sqlFields += ",ParentRef_ListID"
                            _sqlValues += ",@ParentRef_ListID"
                        End If
                        If _temp.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _temp.ParentRef_FullName)
                            _sqlFields += ",ParentRef_FullName"
                            _sqlValues += ",@ParentRef_FullName"
                        End If
                        If _temp.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_temp.Sublevel))
                            _sqlFields += ",Sublevel"
                            _sqlValues += ",@Sublevel"
                        End If
                        If _temp.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", _temp.AccountType)
                            _sqlFields += ",AccountType"
                            _sqlValues += ",@AccountType"
                        End If
                        If _temp.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _temp.AccountNumber)
                            _sqlFields += ",AccountNumber"
                            _sqlValues += ",@AccountNumber"
                        End If
                        If _temp.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", _temp.BankNumber)
                            _sqlFields += ",BankNumber"
                            _sqlValues += ",@BankNumber"
                        End If
                        If _temp.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", _temp.Desc)
                            _sqlFields += ",[Desc]"
                            _sqlValues += ",@FooDesc"
                        End If
                        If _temp.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(_temp.Balance, Globalization.CultureInfo.InvariantCulture))
                            _sqlFields += ",Balance"
                            _sqlValues += ",@Balance"
                        End If
                        If _temp.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(_temp.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            _sqlFields += ",TotalBalance"
                            _sqlValues += ",@TotalBalance"
                        End If
                        If _temp.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", _temp.CashFlowClassification)
                            _sqlFields += ",CashFlowClassification"
                            _sqlValues += ",@CashFlowClassification"
                        End If
                        If _temp.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", _temp.SpecialAccountType)
                            _sqlFields += ",SpecialAccountType"
                            _sqlValues += ",@SpecialAccountType"
                        End If
                        If _temp.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _temp.SalesTaxCodeRef_ListID)
                            _sqlFields += ",SalesTaxCodeRef_ListID"
                            _sqlValues += ",@SalesTaxCodeRef_ListID"
                        End If
                        If _temp.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _temp.SalesTaxCodeRef_FullName)
                            _sqlFields += ",SalesTaxCodeRef_FullName"
                            _sqlValues += ",@SalesTaxCodeRef_FullName"
                        End If
                        If _temp.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(_temp.IsTaxAccount))
                            _sqlFields += ",IsTaxAccount"
                            _sqlValues += ",@IsTaxAccount"
                        End If
                        If _temp.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(_temp.TaxLineID))
                            _sqlFields += ",TaxLineID"
                            _sqlValues += ",@TaxLineID"
                        End If
                        If _temp.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", _temp.TaxLineName)
                            _sqlFields += ",TaxLineName"
                            _sqlValues += ",@TaxLineName"
                        End If
                        If _temp.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _temp.CurrencyRef_ListID)
                            _sqlFields += ",CurrencyRef_ListID"
                            _sqlValues += ",@CurrencyRef_ListID"
                        End If
                        If _temp.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _temp.CurrencyRef_FullName)
                            _sqlFields += ",CurrencyRef_FullName"
                            _sqlValues += ",@CurrencyRef_FullName"
                        End If
                        If _temp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _temp.UserData)
                            _sqlFields += ",UserData"
                            _sqlValues += ",@UserData"
                        End If
                        ' For example, a record with only ListID, Name and IsActive gives "INSERT
                        ' INTO account ( ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive
                        ' )".
                        _sqlCommand += _sqlFields & " ) VALUES ( " & _sqlValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The command is disposed here as on the success path; the next row builds a new
                ' one.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _temp.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, _temp.ListID)
            End Try

        Next

    End Sub
    ''' <summary>
    ''' SQLServerPopulate
    ''' </summary>
    Private Sub SQLServerPopulate()
        ' SQL Server and Azure version of AccessPopulate, with the same field rules and lookup,
        ' built on SqlClient commands over oConnSQL. SqlClient binds parameters by name, so the
        ' parameter order does not have to follow the text.
        Dim _sql As String = "", _sqlCommand As String = "", _sqlFields As String = "", _sqlValues As String = ""
        Dim _count As Object = 0
        For Each _temp As Account In accountList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                RaiseEvent StatusEvent("Sending to database: Account")
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same lookup rule as AccessPopulate: it runs for UserData support, an empty
                ' gAppendData or a refresh; otherwise _count stays 0 and rows are inserted.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    _sql = "SELECT COUNT(*) FROM account WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(_sql, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(_temp.ListID, ""))
                    _count = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                If _count > 0 Then 'record exists/update
                    _sqlCommand = "UPDATE account Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If _temp.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_temp.TimeCreated))
                            _sqlCommand += "TimeCreated =@TimeCreated"
                        End If
                        If _temp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_temp.TimeModified))
                            _sqlCommand += ",TimeModified=@TimeModified"
                        End If
                        If _temp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _temp.EditSequence)
                            _sqlCommand += ",EditSequence=@EditSequence"
                        End If
                        If _temp.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _temp.Name)
                            _sqlCommand += ",Name=@Name"
                        End If
                        If _temp.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _temp.FullName)
                            _sqlCommand += ",FullName=@FullName"
                        End If
                        If _temp.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_temp.IsActive))
                            _sqlCommand += ",IsActive=@IsActive"
                        End If
                        If _temp.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _temp.ParentRef_ListID)
                            _sqlCommand += ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If _temp.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _temp.ParentRef_FullName)
                            _sqlCommand += ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If _temp.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_temp.Sublevel))
                            _sqlCommand += ",Sublevel=@Sublevel"
                        End If
                        If _temp.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", _temp.AccountType)
                            _sqlCommand += ",AccountType=@AccountType"
                        End If
                        If _temp.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _temp.AccountNumber)
                            _sqlCommand += ",AccountNumber=@AccountNumber"
                        End If
                        If _temp.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", _temp.BankNumber)
                            _sqlCommand += ",BankNumber=@BankNumber"
                        End If
                        If _temp.Desc <> "" Then
                            ' [Desc] is bracketed as in Access, since DESC is also reserved in SQL
                            ' Server.
                            .Parameters.AddWithValue("@FooDesc", _temp.Desc)
                            _sqlCommand += ",[Desc]=@FooDesc"
                        End If
                        If _temp.Balance <> "" Then
                            ' The invariant culture reads "1234.56" as 1234.56 whatever the
                            ' machine's regional settings.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(_temp.Balance, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommand += ",Balance=@Balance"
                        End If
                        If _temp.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(_temp.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommand += ",TotalBalance=@TotalBalance"
                        End If
                        If _temp.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", _temp.CashFlowClassification)
                            _sqlCommand += ",CashFlowClassification=@CashFlowClassification"
                        End If
                        If _temp.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", _temp.SpecialAccountType)
                            _sqlCommand += ",SpecialAccountType=@SpecialAccountType"
                        End If
                        If _temp.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _temp.SalesTaxCodeRef_ListID)
                            _sqlCommand += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If _temp.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _temp.SalesTaxCodeRef_FullName)
                            _sqlCommand += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If _temp.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(_temp.IsTaxAccount))
                            _sqlCommand += ",IsTaxAccount=@IsTaxAccount"
                        End If
                        If _temp.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(_temp.TaxLineID))
                            _sqlCommand += ",TaxLineID=@TaxLineID"
                        End If
                        If _temp.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", _temp.TaxLineName)
                            _sqlCommand += ",TaxLineName=@TaxLineName"
                        End If
                        If _temp.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _temp.CurrencyRef_ListID)
                            _sqlCommand += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If _temp.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _temp.CurrencyRef_FullName)
                            _sqlCommand += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        _sqlCommand += ",LSData=@LSData"
                        If _temp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _temp.UserData)
                            _sqlCommand += ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(_temp.ListID, ""))
                        _sqlCommand += " WHERE ListID=@ListID"
                        ' Same leading-comma fix as in AccessPopulate, for records with no
                        ' TimeCreated.
                        _sqlCommand = _sqlCommand.Replace("UPDATE account Set ,", "UPDATE account Set ")

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _sqlCommand
                    End With

                    ' gRowsUpdated is raised after the statement runs; an exception skips the
                    ' increment and goes to the catch.
                    commandSQL.ExecuteNonQuery()
                    GlobalVariable.gRowsUpdated += 1
                Else 'record does not exists/insert

                    _sqlFields = ""
                    _sqlValues = ""
                    _sqlCommand = "INSERT INTO account ( "

                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If _temp.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _temp.ListID)
                            _sqlFields += "ListID"
                            _sqlValues += "@ListID"
                        End If
                        If _temp.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_temp.TimeCreated))
                            _sqlFields += ",TimeCreated"
                            _sqlValues += ",@TimeCreated"
                        End If
                        If _temp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_temp.TimeModified))
                            _sqlFields += ",TimeModified"
                            _sqlValues += ",@TimeModified"
                        End If
                        If _temp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _temp.EditSequence)
                            _sqlFields += ",EditSequence"
                            _sqlValues += ",@EditSequence"
                        End If
                        If _temp.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _temp.Name)
                            _sqlFields += ",Name"
                            _sqlValues += ",@Name"
                        End If
                        If _temp.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _temp.FullName)
                            _sqlFields += ",FullName"
                            _sqlValues += ",@FullName"
                        End If
                        If _temp.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_temp.IsActive))
                            _sqlFields += ",IsActive"
                            _sqlValues += ",@IsActive"
                        End If
                        If _temp.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _temp.ParentRef_ListID)
                            _sqlFields += ",ParentRef_ListID"
                            _sqlValues += ",@ParentRef_ListID"
                        End If
                        If _temp.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _temp.ParentRef_FullName)
                            _sqlFields += ",ParentRef_FullName"
                            _sqlValues += ",@ParentRef_FullName"
                        End If
                        If _temp.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_temp.Sublevel))
                            _sqlFields += ",Sublevel"
                            _sqlValues += ",@Sublevel"
                        End If
                        If _temp.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", _temp.AccountType)
                            _sqlFields += ",AccountType"
                            _sqlValues += ",@AccountType"
                        End If
                        If _temp.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _temp.AccountNumber)
                            _sqlFields += ",AccountNumber"
                            _sqlValues += ",@AccountNumber"
                        End If
                        If _temp.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", _temp.BankNumber)
                            _sqlFields += ",BankNumber"
                            _sqlValues += ",@BankNumber"
                        End If
                        If _temp.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", _temp.Desc)
                            _sqlFields += ",[Desc]"
                            _sqlValues += ",@FooDesc"
                        End If
                        If _temp.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(_temp.Balance, Globalization.CultureInfo.InvariantCulture))
                            _sqlFields += ",Balance"
                            _sqlValues += ",@Balance"
                        End If
                        If _temp.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(_temp.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            _sqlFields += ",TotalBalance"
                            _sqlValues += ",@TotalBalance"
                        End If
                        If _temp.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", _temp.CashFlowClassification)
                            _sqlFields += ",CashFlowClassification"
                            _sqlValues += ",@CashFlowClassification"
                        End If
                        If _temp.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", _temp.SpecialAccountType)
                            _sqlFields += ",SpecialAccountType"
                            _sqlValues += ",@SpecialAccountType"
                        End If
                        If _temp.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _temp.SalesTaxCodeRef_ListID)
                            _sqlFields += ",SalesTaxCodeRef_ListID"
                            _sqlValues += ",@SalesTaxCodeRef_ListID"
                        End If
                        If _temp.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _temp.SalesTaxCodeRef_FullName)
                            _sqlFields += ",SalesTaxCodeRef_FullName"
                            _sqlValues += ",@SalesTaxCodeRef_FullName"
                        End If
                        If _temp.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(_temp.IsTaxAccount))
                            _sqlFields += ",IsTaxAccount"
                            _sqlValues += ",@IsTaxAccount"
                        End If
                        If _temp.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(_temp.TaxLineID))
                            _sqlFields += ",TaxLineID"
                            _sqlValues += ",@TaxLineID"
                        End If
                        If _temp.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", _temp.TaxLineName)
                            _sqlFields += ",TaxLineName"
                            _sqlValues += ",@TaxLineName"
                        End If
                        If _temp.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _temp.CurrencyRef_ListID)
                            _sqlFields += ",CurrencyRef_ListID"
                            _sqlValues += ",@CurrencyRef_ListID"
                        End If
                        If _temp.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _temp.CurrencyRef_FullName)
                            _sqlFields += ",CurrencyRef_FullName"
                            _sqlValues += ",@CurrencyRef_FullName"
                        End If
                        If _temp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _temp.UserData)
                            _sqlFields += ",UserData"
                            _sqlValues += ",@UserData"
                        End If
                        ' The column and value lists are joined as in the Access routine, with
                        ' @-named parameters.
                        _sqlCommand += _sqlFields & " ) VALUES ( " & _sqlValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _sqlCommand
                    End With

                    commandSQL.ExecuteNonQuery()
                    GlobalVariable.gRowsAdded += 1

                End If
            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating SQL Server db. ListID:" & _temp.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating SQL Server", ex.Message, _temp.ListID)
            End Try
        Next

    End Sub
    ''' <summary>
    ''' MySQLServerPopulate
    ''' </summary>
    Private Sub MySQLServerPopulate()
        ' MySQL version of the same write loop, using MySqlClient commands over oConnMySQL. The
        ' record's Desc goes to a column named Description here, not [Desc].
        Dim _sql As String = "", _sqlCommand As String = "", _sqlFields As String = "", _sqlValues As String = ""
        Dim _count As Object = 0
        For Each _temp As Account In accountList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                RaiseEvent StatusEvent("Sending to database: Account")
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    _sql = "SELECT COUNT(*) FROM account WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(_sql, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(_temp.ListID, ""))
                    _count = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If
                If _count > 0 Then 'record exists/update
                    _sqlCommand = "UPDATE account Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _temp.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_temp.TimeCreated))
                            _sqlCommand += "TimeCreated =@TimeCreated"
                        End If
                        If _temp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_temp.TimeModified))
                            _sqlCommand += ",TimeModified=@TimeModified"
                        End If
                        If _temp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _temp.EditSequence)
                            _sqlCommand += ",EditSequence=@EditSequence"
                        End If
                        If _temp.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _temp.Name)
                            _sqlCommand += ",Name=@Name"
                        End If
                        If _temp.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _temp.FullName)
                            _sqlCommand += ",FullName=@FullName"
                        End If
                        If _temp.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_temp.IsActive))
                            _sqlCommand += ",IsActive=@IsActive"
                        End If
                        If _temp.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _temp.ParentRef_ListID)
                            _sqlCommand += ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If _temp.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _temp.ParentRef_FullName)
                            _sqlCommand += ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If _temp.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_temp.Sublevel))
                            _sqlCommand += ",Sublevel=@Sublevel"
                        End If
                        If _temp.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", _temp.AccountType)
                            _sqlCommand += ",AccountType=@AccountType"
                        End If
                        If _temp.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _temp.AccountNumber)
                            _sqlCommand += ",AccountNumber=@AccountNumber"
                        End If
                        If _temp.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", _temp.BankNumber)
                            _sqlCommand += ",BankNumber=@BankNumber"
                        End If
                        If _temp.Desc <> "" Then
                            ' Description replaces Desc as the column name, so no quoting is
                            ' needed.
                            .Parameters.AddWithValue("@Description", _temp.Desc)
                            _sqlCommand += ",Description=@Description"
                        End If
                        If _temp.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(_temp.Balance, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommand += ",Balance=@Balance"
                        End If
                        If _temp.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(_temp.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommand += ",TotalBalance=@TotalBalance"
                        End If
                        If _temp.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", _temp.CashFlowClassification)
                            _sqlCommand += ",CashFlowClassification=@CashFlowClassification"
                        End If
                        If _temp.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", _temp.SpecialAccountType)
                            _sqlCommand += ",SpecialAccountType=@SpecialAccountType"
                        End If
                        If _temp.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _temp.SalesTaxCodeRef_ListID)
                            _sqlCommand += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If _temp.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _temp.SalesTaxCodeRef_FullName)
                            _sqlCommand += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If _temp.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(_temp.IsTaxAccount))
                            _sqlCommand += ",IsTaxAccount=@IsTaxAccount"
                        End If
                        If _temp.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(_temp.TaxLineID))
                            _sqlCommand += ",TaxLineID=@TaxLineID"
                        End If
                        If _temp.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", _temp.TaxLineName)
                            _sqlCommand += ",TaxLineName=@TaxLineName"
                        End If
                        If _temp.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _temp.CurrencyRef_ListID)
                            _sqlCommand += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If _temp.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _temp.CurrencyRef_FullName)
                            _sqlCommand += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' LSData is cleared on update here too; inserts leave it unset.
                        .Parameters.AddWithValue("@LSData", "")
                        _sqlCommand += ",LSData=@LSData"
                        If _temp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _temp.UserData)
                            _sqlCommand += ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(_temp.ListID, ""))
                        _sqlCommand += " WHERE ListID=@ListID"
                        _sqlCommand = _sqlCommand.Replace("UPDATE account Set ,", "UPDATE account Set ")
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    commandMySQL.ExecuteNonQuery()
                    GlobalVariable.gRowsUpdated += 1
                Else  'record does not exists/insert
                    _sqlFields = ""
                    _sqlValues = ""
                    _sqlCommand = "INSERT INTO account ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _temp.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _temp.ListID)
                            _sqlFields += "ListID"
                            _sqlValues += "@ListID"
                        End If
                        If _temp.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_temp.TimeCreated))
                            _sqlFields += ",TimeCreated"
                            _sqlValues += ",@TimeCreated"
                        End If
                        If _temp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_temp.TimeModified))
                            _sqlFields += ",TimeModified"
                            _sqlValues += ",@TimeModified"
                        End If
                        If _temp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _temp.EditSequence)
                            _sqlFields += ",EditSequence"
                            _sqlValues += ",@EditSequence"
                        End If
                        If _temp.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _temp.Name)
                            _sqlFields += ",Name"
                            _sqlValues += ",@Name"
                        End If
                        If _temp.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _temp.FullName)
                            _sqlFields += ",FullName"
                            _sqlValues += ",@FullName"
                        End If
                        If _temp.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_temp.IsActive))
                            _sqlFields += ",IsActive"
                            _sqlValues += ",@IsActive"
                        End If
                        If _temp.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _temp.ParentRef_ListID)
                            _sqlFields += ",ParentRef_ListID"
                            _sqlValues += ",@ParentRef_ListID"
                        End If
                        If _temp.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _temp.ParentRef_FullName)
                            _sqlFields += ",ParentRef_FullName"
                            _sqlValues += ",@ParentRef_FullName"
                        End If
                        If _temp.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_temp.Sublevel))
                            _sqlFields += ",Sublevel"
                            _sqlValues += ",@Sublevel"
                        End If
                        If _temp.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", _temp.AccountType)
                            _sqlFields += ",AccountType"
                            _sqlValues += ",@AccountType"
                        End If
                        If _temp.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _temp.AccountNumber)
                            _sqlFields += ",AccountNumber"
                            _sqlValues += ",@AccountNumber"
                        End If
                        If _temp.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", _temp.BankNumber)
                            _sqlFields += ",BankNumber"
                            _sqlValues += ",@BankNumber"
                        End If
                        If _temp.Desc <> "" Then
                            .Parameters.AddWithValue("@Description", _temp.Desc)
                            _sqlFields += ",Description"
                            _sqlValues += ",@Description"
                        End If
                        If _temp.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(_temp.Balance, Globalization.CultureInfo.InvariantCulture))
                            _sqlFields += ",Balance"
                            _sqlValues += ",@Balance"
                        End If
                        If _temp.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(_temp.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            _sqlFields += ",TotalBalance"
                            _sqlValues += ",@TotalBalance"
                        End If
                        If _temp.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", _temp.CashFlowClassification)
                            _sqlFields += ",CashFlowClassification"
                            _sqlValues += ",@CashFlowClassification"
                        End If
                        If _temp.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", _temp.SpecialAccountType)
                            _sqlFields += ",SpecialAccountType"
                            _sqlValues += ",@SpecialAccountType"
                        End If
                        If _temp.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _temp.SalesTaxCodeRef_ListID)
                            _sqlFields += ",SalesTaxCodeRef_ListID"
                            _sqlValues += ",@SalesTaxCodeRef_ListID"
                        End If
                        If _temp.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _temp.SalesTaxCodeRef_FullName)
                            _sqlFields += ",SalesTaxCodeRef_FullName"
                            _sqlValues += ",@SalesTaxCodeRef_FullName"
                        End If
                        If _temp.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(_temp.IsTaxAccount))
                            _sqlFields += ",IsTaxAccount"
                            _sqlValues += ",@IsTaxAccount"
                        End If
                        If _temp.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(_temp.TaxLineID))
                            _sqlFields += ",TaxLineID"
                            _sqlValues += ",@TaxLineID"
                        End If
                        If _temp.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", _temp.TaxLineName)
                            _sqlFields += ",TaxLineName"
                            _sqlValues += ",@TaxLineName"
                        End If
                        If _temp.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _temp.CurrencyRef_ListID)
                            _sqlFields += ",CurrencyRef_ListID"
                            _sqlValues += ",@CurrencyRef_ListID"
                        End If
                        If _temp.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _temp.CurrencyRef_FullName)
                            _sqlFields += ",CurrencyRef_FullName"
                            _sqlValues += ",@CurrencyRef_FullName"
                        End If
                        If _temp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _temp.UserData)
                            _sqlFields += ",UserData"
                            _sqlValues += ",@UserData"
                        End If
                        _sqlCommand += _sqlFields & " ) VALUES ( " & _sqlValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    commandMySQL.ExecuteNonQuery()
                    GlobalVariable.gRowsAdded += 1
                End If
            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & _temp.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL Server", ex.Message, _temp.ListID)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' OraclePopulate
    ''' </summary>
    Private Sub OraclePopulate()
        ' Oracle version of the write loop over oConnOracle. Placeholders use a colon prefix, and
        ' the OracleParameter names leave the colon out. Unlike the other three routines,
        ' IsActive, IsTaxAccount, Sublevel and TaxLineID are passed as the record's text, with no
        ' conversion here.
        Dim _sql As String = "", _sqlCommand As String = "", _sqlFields As String = "", _sqlValues As String = ""
        Dim _count As Object = 0
        For Each _temp As Account In accountList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                RaiseEvent StatusEvent("Sending to database: Account")
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' Oracle commands bind by position unless told otherwise. Each command here
                    ' adds parameters in the order their placeholders appear, with ListID last in
                    ' the UPDATE.
                    _sql = "SELECT COUNT(*) FROM account WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(_sql, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(_temp.ListID, "")))
                    _count = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                If _count > 0 Then 'record exists/update
                    _sqlCommand = "UPDATE account Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If _temp.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(_temp.TimeCreated)))
                            _sqlCommand += "TimeCreated =:TimeCreated"
                        End If
                        If _temp.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(_temp.TimeModified)))
                            _sqlCommand += ",TimeModified=:TimeModified"
                        End If
                        If _temp.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _temp.EditSequence))
                            _sqlCommand += ",EditSequence=:EditSequence"
                        End If
                        If _temp.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", _temp.Name))
                            _sqlCommand += ",Name=:Name"
                        End If
                        If _temp.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", _temp.FullName))
                            _sqlCommand += ",FullName=:FullName"
                        End If
                        If _temp.IsActive <> "" Then
                            ' IsActive text such as "true" is bound as a string here, not
                            ' converted to a boolean.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", _temp.IsActive))
                            _sqlCommand += ",IsActive=:IsActive"
                        End If
                        If _temp.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", _temp.ParentRef_ListID))
                            _sqlCommand += ",ParentRef_ListID=:ParentRef_ListID"
                        End If
                        If _temp.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", _temp.ParentRef_FullName))
                            _sqlCommand += ",ParentRef_FullName=:ParentRef_FullName"
                        End If
                        If _temp.Sublevel <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", _temp.Sublevel))
                            _sqlCommand += ",Sublevel=:Sublevel"
                        End If
                        If _temp.AccountType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountType", _temp.AccountType))
                            _sqlCommand += ",AccountType=:AccountType"
                        End If
                        If _temp.AccountNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountNumber", _temp.AccountNumber))
                            _sqlCommand += ",AccountNumber=:AccountNumber"
                        End If
                        If _temp.BankNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankNumber", _temp.BankNumber))
                            _sqlCommand += ",BankNumber=:BankNumber"
                        End If
                        If _temp.Desc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", _temp.Desc))
                            _sqlCommand += ",Description=:Description"
                        End If
                        If _temp.Balance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Balance", Convert.ToDecimal(_temp.Balance, Globalization.CultureInfo.InvariantCulture)))
                            _sqlCommand += ",Balance=:Balance"
                        End If
                        If _temp.TotalBalance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalBalance", Convert.ToDecimal(_temp.TotalBalance, Globalization.CultureInfo.InvariantCulture)))
                            _sqlCommand += ",TotalBalance=:TotalBalance"
                        End If
                        If _temp.CashFlowClassification <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CashFlowClassification", _temp.CashFlowClassification))
                            _sqlCommand += ",CashFlowClassification=:CashFlowClassification"
                        End If
                        If _temp.SpecialAccountType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SpecialAccountType", _temp.SpecialAccountType))
                            _sqlCommand += ",SpecialAccountType=:SpecialAccountType"
                        End If
                        If _temp.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", _temp.SalesTaxCodeRef_ListID))
                            _sqlCommand += ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If
                        If _temp.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", _temp.SalesTaxCodeRef_FullName))
                            _sqlCommand += ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If
                        If _temp.IsTaxAccount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxAccount", _temp.IsTaxAccount))
                            _sqlCommand += ",IsTaxAccount=:IsTaxAccount"
                        End If
                        If _temp.TaxLineID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxLineID", _temp.TaxLineID))
                            _sqlCommand += ",TaxLineID=:TaxLineID"
                        End If
                        If _temp.TaxLineName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxLineName", _temp.TaxLineName))
                            _sqlCommand += ",TaxLineName=:TaxLineName"
                        End If
                        If _temp.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", _temp.CurrencyRef_ListID))
                            _sqlCommand += ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If _temp.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", _temp.CurrencyRef_FullName))
                            _sqlCommand += ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        ' LSData is cleared on update as in the other routines, using an empty
                        ' string as the value.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        _sqlCommand += ",LSData=:LSData"
                        If _temp.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _temp.UserData))
                            _sqlCommand += ",UserData=:UserData"
                        End If
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(_temp.ListID, "")))
                        _sqlCommand += " WHERE ListID=:ListID"
                        ' Same leading-comma fix as in the other routines, here with the
                        ' colon-prefixed placeholders.
                        _sqlCommand = _sqlCommand.Replace("UPDATE account Set ,", "UPDATE account Set ")
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    ' The UPDATE runs with ListID as its last bound value, matching the WHERE
                    ' placeholder at the end of the text.
                    commandOracle.ExecuteNonQuery()
                    GlobalVariable.gRowsUpdated += 1
                Else  'record not exists/insert
                    _sqlFields = ""
                    _sqlValues = ""
                    _sqlCommand = "INSERT INTO account ( "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If _temp.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _temp.ListID))
                            _sqlFields += "ListID"
                            _sqlValues += ":ListID"
                        End If
                        If _temp.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(_temp.TimeCreated)))
                            _sqlFields += ",TimeCreated"
                            _sqlValues += ",:TimeCreated"
                        End If
                        If _temp.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(_temp.TimeModified)))
                            _sqlFields += ",TimeModified"
                            _sqlValues += ",:TimeModified"
                        End If
                        If _temp.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _temp.EditSequence))
                            _sqlFields += ",EditSequence"
                            _sqlValues += ",:EditSequence"
                        End If
                        If _temp.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", _temp.Name))
                            _sqlFields += ",Name"
                            _sqlValues += ",:Name"
                        End If
                        If _temp.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", _temp.FullName))
                            _sqlFields += ",FullName"
                            _sqlValues += ",:FullName"
                        End If
                        If _temp.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", _temp.IsActive))
                            _sqlFields += ",IsActive"
                            _sqlValues += ",:IsActive"
                        End If
                        If _temp.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", _temp.ParentRef_ListID))
                            _sqlFields += ",ParentRef_ListID"
                            _sqlValues += ",:ParentRef_ListID"
                        End If
                        If _temp.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", _temp.ParentRef_FullName))
                            _sqlFields += ",ParentRef_FullName"
                            _sqlValues += ",:ParentRef_FullName"
                        End If
                        If _temp.Sublevel <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", _temp.Sublevel))
                            _sqlFields += ",Sublevel"
                            _sqlValues += ",:Sublevel"
                        End If
                        If _temp.AccountType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountType", _temp.AccountType))
                            _sqlFields += ",AccountType"
                            _sqlValues += ",:AccountType"
                        End If
                        If _temp.AccountNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountNumber", _temp.AccountNumber))
                            _sqlFields += ",AccountNumber"
                            _sqlValues += ",:AccountNumber"
                        End If
                        If _temp.BankNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankNumber", _temp.BankNumber))
                            _sqlFields += ",BankNumber"
                            _sqlValues += ",:BankNumber"
                        End If
                        If _temp.Desc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", _temp.Desc))
                            _sqlFields += ",Description"
                            _sqlValues += ",:Description"
                        End If
                        If _temp.Balance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Balance", Convert.ToDecimal(_temp.Balance, Globalization.CultureInfo.InvariantCulture)))
                            _sqlFields += ",Balance"
                            _sqlValues += ",:Balance"
                        End If
                        If _temp.TotalBalance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalBalance", Convert.ToDecimal(_temp.TotalBalance, Globalization.CultureInfo.InvariantCulture)))
                            _sqlFields += ",TotalBalance"
                            _sqlValues += ",:TotalBalance"
                        End If
                        If _temp.CashFlowClassification <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CashFlowClassification", _temp.CashFlowClassification))
                            _sqlFields += ",CashFlowClassification"
                            _sqlValues += ",:CashFlowClassification"
                        End If
                        If _temp.SpecialAccountType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SpecialAccountType", _temp.SpecialAccountType))
                            _sqlFields += ",SpecialAccountType"
                            _sqlValues += ",:SpecialAccountType"
                        End If
                        If _temp.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", _temp.SalesTaxCodeRef_ListID))
                            _sqlFields += ",SalesTaxCodeRef_ListID"
                            _sqlValues += ",:SalesTaxCodeRef_ListID"
                        End If
                        If _temp.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", _temp.SalesTaxCodeRef_FullName))
                            _sqlFields += ",SalesTaxCodeRef_FullName"
                            _sqlValues += ",:SalesTaxCodeRef_FullName"
                        End If
                        If _temp.IsTaxAccount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxAccount", _temp.IsTaxAccount))
                            _sqlFields += ",IsTaxAccount"
                            _sqlValues += ",:IsTaxAccount"
                        End If
                        If _temp.TaxLineID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxLineID", _temp.TaxLineID))
                            _sqlFields += ",TaxLineID"
                            _sqlValues += ",:TaxLineID"
                        End If
                        If _temp.TaxLineName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxLineName", _temp.TaxLineName))
                            _sqlFields += ",TaxLineName"
                            _sqlValues += ",:TaxLineName"
                        End If
                        If _temp.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", _temp.CurrencyRef_ListID))
                            _sqlFields += ",CurrencyRef_ListID"
                            _sqlValues += ",:CurrencyRef_ListID"
                        End If
                        If _temp.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", _temp.CurrencyRef_FullName))
                            _sqlFields += ",CurrencyRef_FullName"
                            _sqlValues += ",:CurrencyRef_FullName"
                        End If
                        If _temp.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _temp.UserData))
                            _sqlFields += ",UserData"
                            _sqlValues += ",:UserData"
                        End If
                        _sqlCommand += _sqlFields & " ) VALUES ( " & _sqlValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    commandOracle.ExecuteNonQuery()
                    GlobalVariable.gRowsAdded += 1
                End If
            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle db. ListID:" & _temp.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle db", ex.Message, _temp.ListID)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' WalkAccountQueryRs
    ''' </summary>
    Private Sub WalkAccountQueryRs(_accountList As List(Of Account),
                                   Optional ByVal _Response As String = "",
                                   Optional ByVal _AddRs As Boolean = False,
                                   Optional ByVal _ModRs As Boolean = False)
        ' Parses a qbXML reply into Account objects appended to the given list. It reads _Response
        ' when given, otherwise gResponse. It picks the first AccountAddRs, AccountModRs or
        ' AccountQueryRs element according to the flags and hands each AccountRet to
        ' WalkAccountRet. Parse errors are logged and recorded, and records added before the error
        ' stay in the list.
        Try
            'sets the XML document
            Dim _xmlDoc As New XmlDocument
            ' With no resolver, external entities and DTDs referenced by the reply are not
            ' fetched.
            _xmlDoc.XmlResolver = Nothing
            If _Response <> "" Then
                _xmlDoc.LoadXml(_Response)
            Else
                _xmlDoc.LoadXml(gResponse)
            End If
            Dim _responseList As XmlNodeList

            ' _AddRs takes priority when both flags are set.
            If _AddRs Then
                _responseList = _xmlDoc.GetElementsByTagName("AccountAddRs")
            ElseIf _ModRs Then
                _responseList = _xmlDoc.GetElementsByTagName("AccountModRs")
            Else
                _responseList = _xmlDoc.GetElementsByTagName("AccountQueryRs")
            End If

            ' When the reply has no element of the chosen kind, nothing is added and no error is
            ' recorded.
            If _responseList.Count > 0 Then
                ' gResponseNode is a global, so after the call it still points at this reply's
                ' first response element.
                gResponseNode = _responseList.Item(0)
                ' The status comes from gStatusCode, which the caller's attribute read filled
                ' earlier, not from this element. A negative code stops parsing; a non-numeric one
                ' throws into the catch.
                If Integer.Parse(gStatusCode) < 0 Then
                    Exit Sub
                Else
                    ' A path starting with // searches the whole document, not only below
                    ' gResponseNode, so every AccountRet in the reply is read. For example, a
                    ' reply with three AccountRet elements adds three Accounts.
                    Dim _queryRsList As XmlNodeList = gResponseNode.SelectNodes("//AccountRet")

                    For i As Integer = 0 To _queryRsList.Count - 1
                        Dim rowNode As XmlNode = _queryRsList.Item(i)

                        WalkAccountRet(rowNode, _accountList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Account Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemServiceQueryRs", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' WalkAccountRet
    ''' </summary>
    Private Sub WalkAccountRet(ByVal AccountRet As XmlNode, ByVal _accountList As List(Of Account))
        ' Copies one AccountRet element into a new Account and appends it. Each field is set only
        ' when its child element exists, so a missing element keeps the Account's default value.
        ' Nested references are read only when their parent element is present.
        Try

            ' A Nothing node is ignored and adds nothing.
            If AccountRet Is Nothing Then Exit Sub
            Dim _Account As New Account
            With _Account
                ' Each path starts with ./, so it reads only direct children of this AccountRet.
                If AccountRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = AccountRet.SelectSingleNode("./ListID").InnerText
                If AccountRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = AccountRet.SelectSingleNode("./TimeCreated").InnerText
                If AccountRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = AccountRet.SelectSingleNode("./TimeModified").InnerText
                If AccountRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = AccountRet.SelectSingleNode("./EditSequence").InnerText
                If AccountRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = AccountRet.SelectSingleNode("./Name").InnerText
                If AccountRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = AccountRet.SelectSingleNode("./FullName").InnerText
                If AccountRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = AccountRet.SelectSingleNode("./IsActive").InnerText
                If AccountRet.SelectSingleNode("./ParentRef") IsNot Nothing Then
                    If AccountRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = AccountRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    If AccountRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing Then .ParentRef_FullName = AccountRet.SelectSingleNode("./ParentRef/FullName").InnerText
                End If
                If AccountRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = AccountRet.SelectSingleNode("./Sublevel").InnerText
                If AccountRet.SelectSingleNode("./AccountType") IsNot Nothing Then .AccountType = AccountRet.SelectSingleNode("./AccountType").InnerText
                If AccountRet.SelectSingleNode("./AccountNumber") IsNot Nothing Then .AccountNumber = AccountRet.SelectSingleNode("./AccountNumber").InnerText
                If AccountRet.SelectSingleNode("./BankNumber") IsNot Nothing Then .BankNumber = AccountRet.SelectSingleNode("./BankNumber").InnerText
                If AccountRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = AccountRet.SelectSingleNode("./Desc").InnerText
                If AccountRet.SelectSingleNode("./Balance") IsNot Nothing Then .Balance = AccountRet.SelectSingleNode("./Balance").InnerText
                If AccountRet.SelectSingleNode("./TotalBalance") IsNot Nothing Then .TotalBalance = AccountRet.SelectSingleNode("./TotalBalance").InnerText
                If AccountRet.SelectSingleNode("./CashFlowClassification") IsNot Nothing Then .CashFlowClassification = AccountRet.SelectSingleNode("./CashFlowClassification").InnerText
                If AccountRet.SelectSingleNode("./SpecialAccountType") IsNot Nothing Then .SpecialAccountType = AccountRet.SelectSingleNode("./SpecialAccountType").InnerText
                If AccountRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                    If AccountRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = AccountRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If AccountRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = AccountRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                If AccountRet.SelectSingleNode("./IsTaxAccount") IsNot Nothing Then .IsTaxAccount = AccountRet.SelectSingleNode("./IsTaxAccount").InnerText
                ' TaxLineID and TaxLineName are read from inside TaxLineInfoRet, not from the
                ' account element itself.
                If AccountRet.SelectSingleNode("./TaxLineInfoRet") IsNot Nothing Then
                    If AccountRet.SelectSingleNode("./TaxLineInfoRet/TaxLineID") IsNot Nothing Then .TaxLineID = AccountRet.SelectSingleNode("./TaxLineInfoRet/TaxLineID").InnerText
                    If AccountRet.SelectSingleNode("./TaxLineInfoRet/TaxLineName") IsNot Nothing Then .TaxLineName = AccountRet.SelectSingleNode("./TaxLineInfoRet/TaxLineName").InnerText
                End If

                If AccountRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If AccountRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = AccountRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If AccountRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = AccountRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
            End With

            ' The record is added only after every field is read, so an exception while reading
            ' leaves it out of the list.
            _accountList.Add(_Account)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkAccountRet", ex.Message)
        End Try
    End Sub
End Class
