' Keeps QuickBooks currency records and a local database table in step, using XML requests built
' on the shared gXmlBuilder. The Get methods each send a CurrencyQueryRq with one kind of filter,
' check the returned status and parse every CurrencyRet into currencyList through
' WalkCurrencyQueryRs and WalkCurrencyRet. Populate and RefreshFromQB fill currencyList the same
' way and hand it to SendResponseToDatabase, which picks an Access, SQL Server, MySQL or Oracle
' writer that updates a row with the same ListID or inserts a new one. UpdateQuickBooks and
' UpdateQB go the other way, sending one Add or Mod request per record and retrying a Mod with a
' fresh EditSequence when QuickBooks answers status 3200. The methods share state through global
' fields declared outside this class (connection and cancel flags, last reply, status code and
' message) and through currencyList, which most entry points replace before filling.
Imports System.IO
Imports System.Data.OleDb
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports OADB = Oracle.ManagedDataAccess.Client
Imports System.Xml
Imports SDKDatabase
Imports Enumerations
Imports System.Data.SqlClient
Imports LSEmailNotification

''' <summary>
''' Holds the working list and per-instance status for runs against the Currency list. Requests,
''' replies, status codes, progress counters and the cancel flag live in global fields that every
''' method reads and overwrites, so two instances used at the same time would read each other's
''' values.
''' </summary>
Public Class Currencies
    ''' <summary>
    ''' Working list shared by the parse, write and update steps. WalkCurrencyQueryRs appends to it,
    ''' the database writers read from it, and the Get methods return this same instance. Each query
    ''' assigns a new list instead of clearing the old one, so a list a caller got earlier keeps its
    ''' contents after the next call.
    ''' </summary>
    Public currencyList As New List(Of Currency)

    ''' <summary>
    ''' Name used in QuickBooks-side helpers, trace calls and every error entry and event text
    ''' raised by this class.
    ''' </summary>
    Public Const TableNameQB As String = "Currency"
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' Name passed to the database helpers such as DeleteRecordFromDB and AppendStartQuery; the SQL
    ''' inside the writers spells the table name out literally instead of using this constant.
    ''' </summary>
    Public Const TableNameDB As String = "currency"
    ''' <summary>
    ''' Passed together with TableNameQB to the record-count and request helpers that Populate and
    ''' RefreshFromQB call.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.Currency

    ''' <summary>
    ''' Copies of the global status, taken only after a successful query or after an Add or Mod send
    ''' in AddSetRecords and UpdateRecords; calls that fail leave the values from the previous
    ''' success in place.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""

    Public Const InsertAllows = True 'Specify False if you prefer that the Insert is only via QuickBooks
    Public Const UpdateAllows = True 'Specify False if you prefer that the Update is only via QuickBooks
    Public Const DeleteAllows = False 'Specify True if you prefer to Delete from the CloudServer
    Public Const FullPopulate = True ' True for create and populate Currency table on local DB


    ''' <summary>
    ''' StatusEvent carries step text, RecordEvent a running count against a total such as 2 of 5
    ''' rows written, CancelEvent fires whenever gCancel is found set, and ErrorEvent carries a
    ''' fuller form of the errorMsg text prefixed with the table name.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Event CancelEvent()
    Public Event ErrorEvent(ByVal _Message As String)

    ''' <summary>
    ''' Collects per-record failures from UpdateQuickBooks, AddSetRecords and UpdateRecords; the
    ''' other methods pass their errors to NewError without this list.
    ''' </summary>
    Private errorList As New List(Of ErrorClass)
    ''' <summary>
    ''' Replaces the list rather than clearing it, so a reference taken from GetErrorList earlier
    ''' keeps its old entries while new failures go to the new list.
    ''' </summary>
    Public Sub ClearErrorList()
        errorList = New List(Of ErrorClass)
    End Sub
    ''' <summary>
    ''' Returns the live list, not a copy, so later failures appear in a list the caller already
    ''' holds until ClearErrorList swaps in a new one.
    ''' </summary>
    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property
    ''' <summary>
    ''' Asks QuickBooks only for the number of currency records. It returns -1 for no connection,
    ''' cancel, empty reply, unparsable count or exception; errorMsg is filled on the no-connection,
    ''' empty-reply and exception paths, but stays as passed on cancel and on an unparsable count.
    ''' </summary>
    Public Function GetCurrencyRecordCount(Optional ByRef errorMsg As String = "") As Integer
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return -1
            End If

            ' Reset here even though this method parses no records, so currencyList is always
            ' empty after a count request.
            currencyList = New List(Of Currency)
            Dim StatusSummary As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1
            Else
                gXmlBuilder = New XMLBLDR
                With gXmlBuilder
                    .NewClear()
                    .OpenAggregateOnly("CurrencyQueryRq", "MetaDataOnly")
                    ' MaxReturned is the largest Integer value, so the count request places no
                    ' limit below any real record count.
                    .CreateElement("MaxReturned", "2147483647")
                    .EndAggregate("CurrencyQueryRq")
                    ' The reply text comes back as the return value; an empty string is treated
                    ' below as a failed send and the message is built from gError and
                    ' gStatusMessage.
                    gResponse = gXmlBuilder.NewSendRequest()
                End With

                ' A fresh builder replaces the one just used, so the next request built anywhere
                ' through gXmlBuilder starts from a new instance.
                gXmlBuilder = New XMLBLDR
                RaiseEvent StatusEvent("QuickBooks Queried")
                ' Cancel is checked again after the round trip, so a cancel raised while waiting
                ' for QuickBooks discards the reply.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return -1
                End If

                '//The quickbook response 
                '//-----------------------
                If gResponse = "" Then
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return -1
                End If

                ' The count is then read from gRetCount as text.
                GetRecordCountAttributesFullPopulateTables(TableNameQB)
                ' TryParse also stores the number in gtotalRecord, the total that later
                ' RecordEvent calls report against. Example: gRetCount "12" sets gtotalRecord to
                ' 12 and returns 12; "" or "abc" sets gtotalRecord to 0 and returns -1.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    Return Integer.Parse(gRetCount)
                Else
                    Return -1
                End If
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns every currency that matches ActiveStatus. On any failure the result is a new empty
    ''' list, so an empty result alone does not tell a failure from a list with no records; errorMsg
    ''' is empty only when nothing went wrong or the call was cancelled.
    ''' </summary>
    Public Function GetAllCurrencies(Optional ByVal ActiveStatus As qbActiveStatus = qbActiveStatus.All, Optional ByRef errorMsg As String = "") As List(Of Currency)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of Currency)
            End If

            currencyList = New List(Of Currency)
            Dim StatusSummary As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Currency)
            Else
                gXmlBuilder = New XMLBLDR
                With gXmlBuilder
                    .NewClear()
                    .OpenAggregateOnly("CurrencyQueryRq")
                    ' The enum value is turned into its XML tag through gEnum's lookup for the
                    ' qbActiveStatus type; GetCurrencyByName maps MatchCriterion the same way.
                    .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
                    .EndAggregate("CurrencyQueryRq")
                    gResponse = .NewSendRequest()
                End With

                gXmlBuilder = New XMLBLDR
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return New List(Of Currency)
                End If

                '//The quickbook response 
                '//-----------------------
                If gResponse = "" Then
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If

                ' Only status "0" counts as success here, so a reply with any other code returns
                ' an empty list, even though WalkCurrencyQueryRs by itself would parse codes of
                ' zero or above.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    StatusCode = gStatusCode
                    StatusSeverity = gStatusSeverity
                    StatusMessage = gStatusMessage
                    WalkCurrencyQueryRs(currencyList)
                    ' Set only by this method and only after a successful full query, marking that
                    ' the currency list was read from QuickBooks in this run.
                    gCurrencyQueried = True
                    ' The returned list is currencyList itself, not a copy; the caller shares it
                    ' with the database writers until the next call assigns a new list.
                    Return currencyList
                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Currency)
        End Try
    End Function
    ''' <summary>
    ''' Looks up currencies by ListID, taking a single ID, a list of IDs or both, and sends the
    ''' single ID after the list. Example: ListID "B" with ListIDs holding "A" and "C" sends ListID
    ''' elements A, C, B in that order.
    ''' </summary>
    Public Function GetCurrenciesByListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByRef errorMsg As String = "") As List(Of Currency)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of Currency)
            End If

            currencyList = New List(Of Currency)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Currency)
            Else
                Dim ListIDToQuery As New List(Of String)
                ' This uses a copy of the caller's list, so the single ListID appended below does
                ' not change the caller's list. When both arguments are Nothing, no ListID element
                ' is written.
                If IsNothing(ListIDs) = False Then ListIDToQuery = New List(Of String)(ListIDs)
                ' Only Nothing is skipped; an empty string still adds an empty ListID element to
                ' the request.
                If IsNothing(ListID) = False Then ListIDToQuery.Add(ListID)
                gXmlBuilder = New XMLBLDR
                With gXmlBuilder
                    .NewClear()
                    .OpenAggregateOnly("CurrencyQueryRq")
                    ' One ListID element per entry in list order; duplicate IDs are sent as given
                    ' and not merged.
                    For Each ListIDItem As String In ListIDToQuery
                        .CreateElement("ListID", ListIDItem)
                    Next
                    .EndAggregate("CurrencyQueryRq")
                    gResponse = .NewSendRequest()
                End With

                gXmlBuilder = New XMLBLDR
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return New List(Of Currency)
                End If

                '//The quickbook response 
                '//-----------------------
                If gResponse = "" Then
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If

                ' The reply status is checked the same way as in GetAllCurrencies, with "0" as the
                ' only success code.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    StatusCode = gStatusCode
                    StatusSeverity = gStatusSeverity
                    StatusMessage = gStatusMessage
                    '//Walk response part below
                    WalkCurrencyQueryRs(currencyList)
                    Return currencyList
                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Currency)
        End Try
    End Function
    ''' <summary>
    ''' Looks up currencies by full name, with the same rules as the ListID lookup: the list is
    ''' copied, the single name is sent last, and only Nothing is left out.
    ''' </summary>
    Public Function GetCurrenciesByFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByRef errorMsg As String = "") As List(Of Currency)
        Try

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of Currency)
            End If

            currencyList = New List(Of Currency)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Currency)
            Else
                Dim FullNamesToQuery As New List(Of String)
                ' This uses a copy of the caller's list, so the single FullName appended below
                ' does not change the caller's list. When both arguments are Nothing, no FullName
                ' element is written.
                If IsNothing(FullNames) = False Then FullNamesToQuery = New List(Of String)(FullNames)
                ' An empty string is not Nothing, so it is still sent as an empty FullName
                ' element.
                If IsNothing(FullName) = False Then FullNamesToQuery.Add(FullName)
                gXmlBuilder = New XMLBLDR
                With gXmlBuilder
                    .NewClear()
                    .OpenAggregateOnly("CurrencyQueryRq")
                    ' One FullName element per entry, in the order given; duplicates are not
                    ' merged.
                    For Each FullNameItem As String In FullNamesToQuery
                        .CreateElement("FullName", FullNameItem)
                    Next
                    .EndAggregate("CurrencyQueryRq")
                    gResponse = .NewSendRequest()
                End With

                gXmlBuilder = New XMLBLDR
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return New List(Of Currency)
                End If

                '//The quickbook response 
                '//-----------------------
                If gResponse = "" Then
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If

                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    StatusCode = gStatusCode
                    StatusSeverity = gStatusSeverity
                    StatusMessage = gStatusMessage
                    '//Walk response part below
                    WalkCurrencyQueryRs(currencyList)
                    Return currencyList
                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Currency)
        End Try
    End Function
    ''' <summary>
    ''' Returns currencies modified between the two dates, sent as FromModifiedDate and
    ''' ToModifiedDate in the query.
    ''' </summary>
    Public Function GetCurrenciesByDateRange(ByVal FromModifiedDate As Date, ByVal ToModifiedDate As Date, Optional ByRef errorMsg As String = "") As List(Of Currency)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of Currency)
            End If
            ' The range must be strictly increasing: equal From and To values are rejected as well
            ' as a reversed pair, so a zero-length range never reaches QuickBooks.
            If Not FromModifiedDate < ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Currency)
            End If

            currencyList = New List(Of Currency)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Currency)
            Else
                gXmlBuilder = New XMLBLDR
                With gXmlBuilder
                    .NewClear()
                    .OpenAggregateOnly("CurrencyQueryRq")
                    ' Each Date is first turned into text with the machine's current culture and
                    ' only then passed to QBFormatDate, so the text QBFormatDate receives depends
                    ' on the culture settings where this runs.
                    .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                    .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                    .EndAggregate("CurrencyQueryRq")
                    gResponse = .NewSendRequest()
                End With

                gXmlBuilder = New XMLBLDR
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return New List(Of Currency)
                End If

                '//The quickbook response 
                '//-----------------------
                If gResponse = "" Then
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If

                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    StatusCode = gStatusCode
                    StatusSeverity = gStatusSeverity
                    StatusMessage = gStatusMessage
                    '//Walk response part below
                    WalkCurrencyQueryRs(currencyList)
                    Return currencyList
                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Currency)
        End Try
    End Function
    ''' <summary>
    ''' Finds currencies by name with a NameFilter holding both a MatchCriterion tag and the Name;
    ''' the match rule is chosen by the caller through qbMatchCriterion and mapped to its XML tag
    ''' through gEnum.
    ''' </summary>
    Public Function GetCurrencyByName(ByVal Name As String, ByVal MatchCriterion As qbMatchCriterion, Optional ByRef errorMsg As String = "") As List(Of Currency)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of Currency)
            End If

            currencyList = New List(Of Currency)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Currency)
            Else
                gXmlBuilder = New XMLBLDR
                With gXmlBuilder
                    .NewClear()
                    .OpenAggregateOnly("CurrencyQueryRq")
                    ' NameFilter is nested inside CurrencyQueryRq, so the aggregates are closed in
                    ' reverse order: NameFilter first, then the query.
                    .OpenAggregateOnly("NameFilter")
                    .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(EnumType.QBMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                    .CreateElement("Name", Name)
                    .EndAggregate("NameFilter")
                    .EndAggregate("CurrencyQueryRq")
                    gResponse = .NewSendRequest()
                End With

                gXmlBuilder = New XMLBLDR
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return New List(Of Currency)
                End If

                '//The quickbook response 
                '//-----------------------
                If gResponse = "" Then
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If

                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    StatusCode = gStatusCode
                    StatusSeverity = gStatusSeverity
                    StatusMessage = gStatusMessage
                    '//Walk response part below
                    WalkCurrencyQueryRs(currencyList)
                    Return currencyList
                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Currency)
        End Try
    End Function
    ''' <summary>
    ''' Finds currencies whose names fall in a range, sent as a NameRangeFilter nested inside the
    ''' query.
    ''' </summary>
    Public Function GetCurrencyByNameRange(ByVal FromName As String, ByVal ToName As String, Optional ByRef errorMsg As String = "") As List(Of Currency)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of Currency)
            End If

            currencyList = New List(Of Currency)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Currency)
            Else
                gXmlBuilder = New XMLBLDR
                With gXmlBuilder
                    .NewClear()
                    .OpenAggregateOnly("CurrencyQueryRq")
                    .OpenAggregateOnly("NameRangeFilter")
                    ' An empty bound is left out, and in Visual Basic Nothing compares equal to an
                    ' empty string, so Nothing is left out too; with both bounds empty the
                    ' NameRangeFilter aggregate is sent with no children.
                    If FromName <> "" Then .CreateElement("FromName", FromName)
                    If ToName <> "" Then .CreateElement("ToName", ToName)
                    .EndAggregate("NameRangeFilter")
                    .EndAggregate("CurrencyQueryRq")
                    gResponse = .NewSendRequest()
                End With

                gXmlBuilder = New XMLBLDR
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return New List(Of Currency)
                End If

                '//The quickbook response 
                '//-----------------------
                If gResponse = "" Then
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If

                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    StatusCode = gStatusCode
                    StatusSeverity = gStatusSeverity
                    StatusMessage = gStatusMessage
                    '//Walk response part below
                    WalkCurrencyQueryRs(currencyList)
                    Return currencyList
                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of Currency)
                End If
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Currency)
        End Try
    End Function
    ''' <summary>
    ''' Builds a Currency from string arguments and appends it to currencyList, returning the same
    ''' instance so the caller can adjust it after the call. No field is checked here; every value
    ''' stays text until the database writers parse dates and numbers later. On an exception a new
    ''' Currency is returned that is not in the list.
    ''' </summary>
    Public Function AddToCurrencyList(ByVal _ListID As String,
                                        ByVal _Name As String,
                                        ByVal _CurrencyCode As String,
                                    Optional ByVal _TimeCreated As String = "",
                                    Optional ByVal _TimeModified As String = "",
                                    Optional ByVal _EditSequence As String = "",
                                    Optional ByVal _IsActive As String = "",
                                    Optional ByVal _ThousandSeparator As String = "",
                                    Optional ByVal _ThousandSeparatorGrouping As String = "",
                                    Optional ByVal _DecimalPlaces As String = "",
                                    Optional ByVal _DecimalSeparator As String = "",
                                    Optional ByVal _IsUserDefinedCurrency As String = "",
                                    Optional ByVal _ExchangeRate As String = "",
                                    Optional ByVal _AsOfDate As String = "",
                                    Optional ByVal _UserData As String = "",
                                    Optional ByVal _Operation As String = "",
                                        Optional ByRef errorMsg As String = "") As Currency
        Try
            ' Operation decides what UpdateQuickBooks does with the record: "add" or "update" in
            ' any letter case sends a request, and any other value is skipped without an error
            ' entry.
            Dim _tempCurrency As New Currency With {.ListID = _ListID,
                    .Name = _Name,
                    .CurrencyCode = _CurrencyCode,
                    .TimeCreated = _TimeCreated,
                    .TimeModified = _TimeModified,
                    .EditSequence = _EditSequence,
                    .IsActive = _IsActive,
                    .ThousandSeparator = _ThousandSeparator,
                    .ThousandSeparatorGrouping = _ThousandSeparatorGrouping,
                    .DecimalPlaces = _DecimalPlaces,
                    .DecimalSeparator = _DecimalSeparator,
                    .IsUserDefinedCurrency = _IsUserDefinedCurrency,
                    .ExchangeRate = _ExchangeRate,
                    .AsOfDate = _AsOfDate,
                    .UserData = _UserData,
                    .Operation = _Operation}

            ' The list grows without a duplicate check, so the same ListID can be added twice and
            ' would then be written twice.
            currencyList.Add(_tempCurrency)
            Return _tempCurrency

        Catch ex As Exception
            errorMsg = ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New Currency
        End Try
    End Function
    ''' <summary>
    ''' Sends each given record to QuickBooks as an Add or a Mod and returns the records parsed from
    ''' the successful replies, in processing order. Failures go to errorList rather than the return
    ''' value, so a result shorter than the input shows skipped or failed records. A cancel seen
    ''' inside the loop returns an empty list, dropping replies already parsed.
    ''' </summary>
    Public Function UpdateQuickBooks(ByVal _Currency As Currency, Optional ByVal _CurrencyList As List(Of Currency) = Nothing) As List(Of Currency)
        Try
            If gConnected = False Then
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of Currency)
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Currency)
            Else
                Dim UpdateResponseList As New List(Of Currency)
                ' Request IDs count list positions from 1 and rise for every record, whether it
                ' succeeded, failed or was skipped, so the third record is always sent as request
                ' 3.
                Dim requestID As Integer = 1
                Dim tempCurrencyList As New List(Of Currency)
                ' A copy of the caller's list is used, so the single _Currency argument appended
                ' below does not change the caller's list.
                If IsNothing(_CurrencyList) = False Then tempCurrencyList = New List(Of Currency)(_CurrencyList)
                If IsNothing(_Currency) = False Then tempCurrencyList.Add(_Currency)

                For Each _tempCurrency As Currency In tempCurrencyList
                    Try
                        ' The shared reply fields are cleared before each record so that a reply
                        ' or error left by the previous record cannot be read as this one's.
                        gError = ""
                        gResponse = ""
                        gResponseQBError = ""
                        ' gUserData carries the record's UserData across the send, since the
                        ' parsed reply holds none; it is copied onto the parsed record after a
                        ' success.
                        gUserData = _tempCurrency.UserData
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return New List(Of Currency)
                        End If
                        ' Operation is compared in lower case, so "Add" and "ADD" both send an
                        ' Add; both If lines run, but a single value can match only one of them.
                        If LCase(_tempCurrency.Operation) = "add" Then AddSetRecords(_tempCurrency, requestID)
                        If LCase(_tempCurrency.Operation) = "update" Then UpdateRecords(_tempCurrency, requestID)

                        ' Only a non-empty response with no recorded QuickBooks error and status 0
                        ' counts as success. A failed check or an Operation other than "add" or
                        ' "update" sends nothing and leaves no QuickBooks error, so no second,
                        ' empty error entry is recorded for it.
                        If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                            'only continue if a valid response from QuickBooks was returned
                            If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, _tempCurrency.ListID, errorList)
                            requestID += 1
                            Continue For
                        End If
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            ' The reply is read as CurrencyAddRs or CurrencyModRs according to the
                            ' operation, and the record found in it is appended to
                            ' UpdateResponseList.
                            WalkCurrencyQueryRs(UpdateResponseList, gResponse, LCase(_tempCurrency.Operation) = "add", LCase(_tempCurrency.Operation) = "update")
                            ' The last item is taken as the record from this reply; when the list
                            ' is still empty, Item(-1) throws and the Catch below files the error
                            ' under this ListID.
                            UpdateResponseList.Item(UpdateResponseList.Count - 1).UserData = gUserData
                        End If

                        requestID += 1

                    Catch ex As Exception
                        ' A failure on one record is filed in errorList and the loop carries on
                        ' with the next record, with requestID still advanced.
                        NewError(TableNameQB, "UpdateQuickBooks", ex.Message, _tempCurrency.ListID, errorList)
                        requestID += 1
                    End Try
                Next
                Return UpdateResponseList
            End If

        Catch ex As Exception
            ' Reached only for failures outside the per-record Try, such as building the copy of
            ' the caller's list.
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Currency)
        End Try
    End Function
    ''' <summary>
    ''' Sends one Add request for UpdateQuickBooks and reports back only through the global fields:
    ''' gResponse holds the reply, gResponseQBError a body-building error, and the status fields the
    ''' reply status. A failed pre-send check is filed straight to errorList and leaves gResponse
    ''' empty.
    ''' </summary>
    Private Sub AddSetRecords(ByVal _tempCurrency As Currency, ByVal _requestID As Integer)
        Try
            'check required fields before sending the record
            Dim QBCheck As String = ""
            ' The check returns an empty string when the record can be sent, otherwise the message
            ' that is filed as the error.
            QBCheck = _tempCurrency.CheckBeforeSend_AddRq()
            If QBCheck = "" Then
                ' The request is assembled in three steps on gXmlBuilder, header with the request
                ' ID, then the record's Add body, then the footer, and only after the footer is it
                ' sent.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                'build Add section of xml
                Dim errormsgCurrency As String = _tempCurrency.BuildXml_AddRq
                'if returned errormsg is <> "" then an error was encountered
                If errormsgCurrency <> "" Then
                    ' Setting gResponseQBError while gResponse is still empty lets
                    ' UpdateQuickBooks file this message in errorList.
                    gResponseQBError = errormsgCurrency
                    Exit Sub
                End If

                'send request and initialize response
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()

                'Set status code, severity and message
                GetAttributesFromAddRs(TableNameQB)
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "AddRecords", QBCheck, _tempCurrency.ListID, errorList)
            End If

        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempCurrency.ListID, errorList)
        End Try
    End Sub
    ''' <summary>
    ''' Mod counterpart of AddSetRecords. When QuickBooks answers status 3200, the EditSequence from
    ''' the CurrencyRet in that reply is stored on the record and the request is rebuilt and resent
    ''' with the same request ID, again for as long as 3200 comes back. A 3200 reply without a
    ''' CurrencyRet makes First throw, and the Catch files the error.
    ''' </summary>
    Private Sub UpdateRecords(ByVal _tempCurrency As Currency, ByVal _requestID As Integer)
        Try
            'check required fields before sending the record
            Dim QBCheck As String = ""
            Dim ErrMsg As String = ""
            QBCheck = _tempCurrency.CheckBeforeSend_ModRq()
            If QBCheck = "" Then
' Retry point: each pass rebuilds the whole request from the header on, so the updated
' EditSequence goes into a new Mod body.
intuitTID:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                'build Mod section of xml
                Dim errormsgCurrency As String = _tempCurrency.BuildXml_ModRq
                'if returned errormsg is <> "" then an error was encountered
                If errormsgCurrency <> "" Then
                    gResponseQBError = errormsgCurrency
                    Exit Sub
                End If

                'send request and initialize response
                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()

                'Set status code, severity and message
                GetAttributesFromModRs(TableNameQB)
                If gStatusCode = "3200" Then 'Out of sync
                    Dim _tempDataGrid As New List(Of Currency)
                    ' The 3200 reply is parsed as a Mod response into a throwaway list, so
                    ' currencyList is left untouched by the retry.
                    WalkCurrencyQueryRs(_tempDataGrid, gResponse, False, True)
                    _tempCurrency.EditSequence = _tempDataGrid.First.EditSequence
                    GoTo intuitTID
                End If
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "UpdateRecords", QBCheck, _tempCurrency.ListID, errorList)
            End If

        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempCurrency.ListID, errorList)
        End Try
    End Sub
    ''' <summary>
    ''' Full load of the Currency table: gets the record count, queries every record and writes them
    ''' all to the database. It returns True only when the write step reached its end; an empty
    ''' QuickBooks list, a failed query, no database connection or a cancel all return False, with
    ''' the reason logged.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Currency Table.", gMyName)
            RaiseEvent StatusEvent("Populating Currency Table.")
            gRecordSent = 0
            currencyList = New List(Of Currency)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Get Record Count and process
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            ' When the count is "0" the query is skipped and control falls through to the
            ' status-message check after this block, where the empty list is logged.
            If gRetCount = "0" Then 'We don't have any records, therefore, don't continue executing the code below
            Else

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                Else
                    ' Builds and sends the full query for this table; its reply is read from
                    ' gResponse below.
                    SendRequestToQB(TableNameQB, EnumTableName)
                    RaiseEvent StatusEvent("QuickBooks Queried")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    If gResponse = "" Then
                        glog.LogEntry(gError, "Currency: " & gStatusMessage, gMyName)
                        Return False
                    End If

                    GetAttributes(TableNameQB)
                    If gStatusCode = "0" Then

                        TracePopulateSave(TableNameQB)
                        ' The reply is parsed into currencyList, which was emptied at the start of
                        ' the method, so only this reply's records are written.
                        WalkCurrencyQueryRs(currencyList)

                        'Send to DB 
                        RaiseEvent StatusEvent("Sending records to database")
                        If gCancel = True Then 'Check if Cancel was requested
                            RaiseEvent CancelEvent()
                            Return False
                        End If

                        ' The total is reset to the parsed count so progress events during the
                        ' write read 1 of 8 up to 8 of 8 for eight records.
                        gtotalRecord = currencyList.Count
                        gRecordSent = 0

                        ' Without a database connection the method raises CancelEvent rather than
                        ' ErrorEvent, so listeners see the failure as a stop.
                        If OpenDatabaseConnection() = False Then
                            glog.LogEntry(gError, "Error Populating Currency Table. NO database connection.", gMyName)
                            RaiseEvent CancelEvent()
                            Return False
                        Else
                            ' AppendStartQuery and AppendEndQuery bracket the write; a cancel
                            ' during the write returns before AppendEndQuery is reached.
                            AppendStartQuery(TableNameDB)
                            ' Both "del" branches run before SendResponseToDatabase, so whatever
                            ' they clear is cleared before the new rows are written; any other
                            ' gAppendData value leaves existing rows in place.
                            If gAppendData = "del" And gCreateTablesFromScratch = True Then 'Add and Replace ALL DATA option
                                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then  'Add and Replace ALL DATA option
                                DeleteRecordFromDB(TableNameDB, True)
                            End If
                            SendResponseToDatabase()
                            If gCancel = True Then
                                Return False
                            End If
                            AppendEndQuery(TableNameDB)
                            Return True
                        End If
                    End If
                End If
            End If

            ' Reached when the count was "0" or the query status was not "0"; QuickBooks' exact
            ' no-match message is logged as a warning, anything else as an error, and both return
            ' False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Currency is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating Currency Table. " & gStatusMessage, gMyName)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Currency  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Currency  Table. ", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Incremental counterpart of Populate. After the count check it deletes rows that QuickBooks
    ''' lists as deleted, then queries through SendRequestToQB_RefreshOperation and writes the reply
    ''' with the existing-row check forced on. It calls no OpenDatabaseConnection and no
    ''' AppendStartQuery or AppendEndQuery, so the writers use whatever connection is already open.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Currency Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing Currency Table.")
            gRecordSent = 0
            currencyList = New List(Of Currency)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Get Record Count and process
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount = "0" Then 'We don't have any records, therefore, don't continue executing the code below
            Else
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Handle deleted records 
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Deleted records are handled before the refresh query; an error inside is logged
                ' there and the refresh carries on.
                HandlesDeletedListFromQB()
                'End of Handle deleted records

                SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "Currency: " & gStatusMessage, gMyName)
                    Return False
                End If

                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then

                    TraceRefreshSave(TableNameQB)
                    WalkCurrencyQueryRs(currencyList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then 'Check if Cancel was requested
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    gtotalRecord = currencyList.Count
                    gRecordSent = 0

                    ' Set only around the write, so during a refresh every writer runs the ListID
                    ' count and updates a row that already exists rather than inserting a second
                    ' copy.
                    mRefreshing = True
                    SendResponseToDatabase()
                    mRefreshing = False
                    If gCancel = True Then
                        Return False
                    End If
                    Return True
                End If
            End If

            ' Two message forms count as no change since the last run: QuickBooks' plain text and
            ' the same text prefixed with the table name; both are logged as info and still return
            ' False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Currency table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = "Currency table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Currency table. " & gStatusMessage, gMyName)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Currency table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Queries QuickBooks for deleted list entries of this table and deletes the local rows with
    ''' the same ListIDs. isDeleted is read after each delete so that only rows reported removed are
    ''' written to the ListDeleted log; a nonzero status skips all deletes without a log entry.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then

                WalkListDeletedRetQueryRs()

                'Send to DB
                Dim isDeleted As Boolean = False
                For Each _tempListDeletedRet As ListDeletedRet In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, _tempListDeletedRet.ListID, isDeleted)
                    If isDeleted = True Then
                        glog.LogEntry(gInfo, _tempListDeletedRet.PrintData(), "ListDeleted")
                    End If
                Next

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Currency table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Pushes pending database changes to QuickBooks. Rows from GetDataRecordsToUpdateByTableName
    ''' are loaded first and rows from GetDataRecordsToAddByTableName after them, so every Mod is
    ''' sent before any Add. Each row goes through ModRecords or AddRecords with its own request ID,
    ''' and the request and reply XML lists are reset at the start so the closing TraceUpdateSave
    ''' covers only this run.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Currency table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. Currency table.")
            gRecordSent = 0

            Dim requestID As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            currencyList = New List(Of Currency)
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim _tempCurrency As Currency
                Do While dataReaderObject.Read
                    _tempCurrency = New Currency
                    ' Each reader row becomes a new Currency; the reader is closed after its loop
                    ' because the same dataReaderObject field then takes the add rows.
                    _tempCurrency.SetDataFromDB(dataReaderObject)
                    currencyList.Add(_tempCurrency)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim _tempCurrency As Currency
                Do While dataReaderObject.Read
                    _tempCurrency = New Currency
                    _tempCurrency.SetDataFromDB(dataReaderObject)
                    currencyList.Add(_tempCurrency)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel = True Then 'Check if Cancel was requested
                RaiseEvent CancelEvent()
                Return False
            End If

            ' AddRecords and ModRecords assign new lists to currencyList when refreshing the
            ' database, but For Each keeps walking the list it started with, so every loaded row
            ' is still processed.
            For Each _Currency As Currency In currencyList
                Try
                    gIDKEYUpdating = _Currency.ListID
                    gUserData = _Currency.UserData

                    ' Operation is matched exactly here, with no LCase as in UpdateQuickBooks, so
                    ' only lower-case "add" and "update" are sent.
                    If _Currency.Operation = "add" Then
                        AddRecords(_Currency, requestID)
                    End If
                    If _Currency.Operation = "update" Then
                        ModRecords(_Currency, requestID)
                    End If
                    ' requestID advances whether the row was sent, skipped or failed, so request
                    ' numbers keep matching list positions.
                    requestID += 1
                Catch ex As Exception
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Currency table. ListID:" & _Currency.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked after each row, so the row in progress always finishes before
                ' the method returns False.
                If gCancel = True Then 'Check if Cancel was requested
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks Currency table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Adds one database row to QuickBooks for UpdateQB, recording the request and reply XML
    ''' against the row's ListID. When gRefreshDatabase is True the local row is rewritten from the
    ''' Add reply. Failures are logged, filed with NewError under gIDKEYUpdating, and the row's
    ''' database ListID is passed to SetOperationFieldListID.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempCurrency As Currency, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'check required fields before sending the record
            Dim QBCheck As String = ""
            QBCheck = _tempCurrency.CheckBeforeSend_AddRq()
            If QBCheck = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                'build Add section of xml
                Dim errormsgCurrency As String = _tempCurrency.BuildXml_AddRq
                'if returned errormsg is <> "" then an error was encountered
                If errormsgCurrency <> "" Then
                    Exit Sub
                End If

                'send request and initialize response
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()

                'Set status code, severity and message
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult keeps the QuickBooks error text when there is one, else the
                ' reply severity; after a success with refresh it is overwritten with "Added".
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The request XML is read back from gXmlBuilder after the send, so the builder
                ' must not be replaced between the send and this line.
                gRequestXmlList.Add(Tuple.Create(_tempCurrency.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempCurrency.ListID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'It was successful at QuickBooks therefore the local DB must reflect the change.
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase = True Then
                        ' currencyList is replaced by a list holding only the record from the Add
                        ' reply, so SendResponseToDatabase below writes just that record.
                        currencyList = New List(Of Currency)
                        WalkCurrencyQueryRs(currencyList, gResponse, True)
                        ' The currency is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ListID is marked so that it is not added again.
                        If currencyList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                        ' First throws when the Add response held no CurrencyRet. The outer Catch
                        ' then logs it under the database ListID, and the local row is kept.
                        currencyList.First.UserData = gUserData
                        ' The local row is removed before the write because it is found by the
                        ' ListID read from the database. The row written back carries the ListID
                        ' from the Add response instead, and deleting first keeps the table from
                        ' ending up with two rows for one currency.
                        DeleteListRecordFromDB(TableNameDB, _tempCurrency.ListID, False)
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        ' Called with the ListID from the reply, the one the rewritten row now
                        ' carries.
                        SetOperationFieldListID(TableNameDB, currencyList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Currency. " & gStatusMessage, gMyName)
                    ' On failure the helper is called with the database ListID, since no record
                    ' came back.
                    SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' When the check fails, the check message is stored in place of a response so the
                ' trace still pairs an empty request with this ListID.
                gRequestXmlList.Add(Tuple.Create(_tempCurrency.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempCurrency.ListID, QBCheck))
                glog.LogEntry(gError, TableNameQB & " table. ListID: " & _tempCurrency.ListID & ". Error . " & QBCheck, gMyName)
                NewError(TableNameQB, "AddRecords", QBCheck, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Currency table. ListID:" & _tempCurrency.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Mod counterpart of AddRecords for UpdateQB, with the same 3200 retry as UpdateRecords.
    ''' Unlike AddRecords, the row is written back without a delete first, because a Mod reply
    ''' carries the record's existing ListID.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempCurrency As Currency, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'check required fields before sending the record
            Dim QBCheck As String = ""
            Dim QBError As String = ""
            QBError = _tempCurrency.CheckBeforeSend_ModRq()

            If QBError = "" Then
' Retry point for a 3200 reply: header, body and footer are built again with the EditSequence just
' read, under the same request ID.
intuitTID:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                'build Mod section of xml
                Dim errormsgCurrency As String = _tempCurrency.BuildXml_ModRq
                'if returned errormsg is <> "" then an error was encountered
                If errormsgCurrency <> "" Then
                    Exit Sub
                End If

                'send request and initialize response
                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()

                'Set status code, severity and message
                GetAttributesFromModRs(TableNameQB)
                If gStatusCode = "3200" Then 'Out of sync
                    Dim _tempDataGrid As New List(Of Currency)
                    ' Parsed into a throwaway list so currencyList, which UpdateQB is walking,
                    ' stays as it was.
                    WalkCurrencyQueryRs(_tempDataGrid, gResponse, False, True)
                    _tempCurrency.EditSequence = _tempDataGrid.First.EditSequence
                    GoTo intuitTID
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempCurrency.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempCurrency.ListID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'It was successful at QuickBooks therefore the local DB must reflect the change.
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set whether or not the database is refreshed, unlike
                    ' AddRecords, which sets "Added" only on the refresh path.
                    gOperationResult = "Updated"
                    If gRefreshDatabase = True Then
                        currencyList = New List(Of Currency)
                        ' The Mod reply replaces currencyList so the write below touches only this
                        ' record, carrying the UserData saved in gUserData.
                        WalkCurrencyQueryRs(currencyList, gResponse, False, True)
                        currencyList.First.UserData = gUserData
                        SendResponseToDatabase()
                        SetOperationFieldListID(TableNameDB, currencyList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Currency. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' When the check fails, the check message is stored in place of a response so the
                ' trace still pairs an empty request with this ListID.
                gRequestXmlList.Add(Tuple.Create(_tempCurrency.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempCurrency.ListID, QBError))
                glog.LogEntry(gError, TableNameQB & " table. ListID: " & _tempCurrency.ListID & ". Error . " & QBError, gMyName)
                NewError(TableNameQB, "ModRecords", QBError, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Currency table. ListID:" & _tempCurrency.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Sends currencyList to the writer for gDatabaseSchema.DbType; Azure uses the SQL Server
    ''' writer, and a type outside these five writes nothing and raises no error. Each writer
    ''' catches errors row by row, so this Catch sees only failures outside the row loops.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access : AccessPopulate()
                Case Enumerations.DatabaseType.SqlServer : SQLServerPopulate()
                Case Enumerations.DatabaseType.Azure : SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL : MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle : OraclePopulate()
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Currency Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Upserts every record in currencyList into the Access table over oConnAccess. A parameterized
    ''' COUNT by ListID chooses between UPDATE and INSERT, and both statements include only fields
    ''' whose text is not empty, so an empty value leaves the stored column as it was on update and
    ''' at the column default on insert. A failing row is logged with the SQL built so far and the
    ''' loop goes on.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim strPopulate As String = ""
        Dim QueryMain As String = ""
        Dim fieldsList As String = ""
        Dim fieldsValues As String = ""
        ' Object so it can hold whatever ExecuteScalar returns; it is compared with 0 through late
        ' binding. When the count query's condition is false for every row, it stays 0 and each
        ' row takes the INSERT branch.
        Dim RowCount As Object = 0
        For Each currenc As Currency In currencyList
            Try
                'either tranman is off and/or the finalizeintegrator is used thus we need to delete previous records
                'use this and not do a delete sql command to avoid conflict with the user
                If gCancel = True Then 'Check if Cancel was requested
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before the write, so a row that fails still advances progress; with
                ' three rows and gtotalRecord 3, the events read 1 of 3, 2 of 3, 3 of 3.
                gRecordSent += 1
                QueryMain = ""
                RaiseEvent StatusEvent("Sending to database: " & "Currency")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Applies for any type of Tran Manipulation.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The count query runs only when UserData is supported, the append option is
                    ' empty or a refresh is writing. Otherwise the existing-row check is skipped.
                    strPopulate = "SELECT COUNT(*) FROM [currency] WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(strPopulate, oConnAccess)
                    ' If(ListID, "") sends an empty string instead of Nothing, so the parameter
                    ' always carries a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(currenc.ListID, ""))
                    RowCount = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If
                ' Any count above zero means at least one row has this ListID, and the WHERE
                ' clause then updates every such row together.
                If RowCount > 0 Then 'exist then update
                    QueryMain = "UPDATE currency Set "
                    ' OleDb binds parameters by position, not by name, so each AddWithValue below
                    ' must run in the same order as its placeholder is appended to QueryMain;
                    ' @ListID is added last to match the WHERE clause at the end.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If currenc.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so text it
                            ' cannot read throws and the whole row is skipped by the Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(currenc.TimeCreated))
                            QueryMain += "TimeCreated=@TimeCreated"
                        End If
                        If currenc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(currenc.TimeModified))
                            QueryMain += ",TimeModified=@TimeModified"
                        End If
                        If currenc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", currenc.EditSequence)
                            QueryMain += ",EditSequence=@EditSequence"
                        End If
                        If currenc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", currenc.Name)
                            QueryMain += ",Name=@Name"
                        End If
                        If currenc.IsActive <> "" Then
                            ' The flag arrives as text such as "true" and Convert.ToBoolean turns
                            ' it into a Boolean; text other than true or false, in any case,
                            ' throws and skips the row.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(currenc.IsActive))
                            QueryMain += ",IsActive=@IsActive"
                        End If
                        If currenc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", currenc.CurrencyCode)
                            QueryMain += ",CurrencyCode=@CurrencyCode"
                        End If
                        If currenc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", currenc.ThousandSeparator)
                            QueryMain += ",ThousandSeparator=@ThousandSeparator"
                        End If
                        If currenc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", currenc.ThousandSeparatorGrouping)
                            QueryMain += ",ThousandSeparatorGrouping=@ThousandSeparatorGrouping"
                        End If
                        If currenc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", currenc.DecimalPlaces)
                            QueryMain += ",DecimalPlaces=@DecimalPlaces"
                        End If
                        If currenc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", currenc.DecimalSeparator)
                            QueryMain += ",DecimalSeparator=@DecimalSeparator"
                        End If
                        If currenc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(currenc.IsUserDefinedCurrency))
                            QueryMain += ",IsUserDefinedCurrency=@IsUserDefinedCurrency"
                        End If
                        If currenc.ExchangeRate <> "" Then
                            ' Parsed with the invariant culture, so "1.25" reads as 1.25 even
                            ' where the local decimal separator is a comma.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(currenc.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            QueryMain += ",ExchangeRate=@ExchangeRate"
                        End If
                        If currenc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(currenc.AsOfDate))
                            QueryMain += ",AsOfDate=@AsOfDate"
                        End If
                        ' LSData is always set to an empty string on update, which also makes sure
                        ' the SET list is never empty even when every optional field is blank.
                        .Parameters.AddWithValue("@LSData", "")
                        QueryMain += ",LSData=@LSData"
                        ' Worked case: with TimeCreated empty and TimeModified set, QueryMain
                        ' starts "UPDATE currency Set ,TimeModified=@TimeModified" and the Replace
                        ' drops the comma after Set.
                        QueryMain = QueryMain.Replace("UPDATE currency Set ,", "UPDATE currency Set ")
                        ' An empty UserData leaves the stored UserData as it was, so text written
                        ' locally survives a refresh from QuickBooks.
                        If currenc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", currenc.UserData)
                            QueryMain += ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(currenc.ListID, ""))
                        QueryMain += " WHERE ListID=@ListID"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = QueryMain

                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else
                    fieldsList = ""
                    fieldsValues = ""
                    QueryMain = "INSERT INTO [currency] ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is the only column added without a leading comma; the column and
                        ' placeholder strings grow in step, so each name stays in the same
                        ' position as its value.
                        If currenc.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", currenc.ListID)
                            fieldsList += "ListID"
                            fieldsValues += "@ListID"
                        End If
                        If currenc.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(currenc.TimeCreated))
                            fieldsList += ",TimeCreated"
                            fieldsValues += ",@TimeCreated"
                        End If
                        If currenc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(currenc.TimeModified))
                            fieldsList += ",TimeModified"
                            fieldsValues += ",@TimeModified"
                        End If
                        If currenc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", currenc.EditSequence)
                            fieldsList += ",EditSequence"
                            fieldsValues += ",@EditSequence"
                        End If
                        If currenc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", currenc.Name)
                            fieldsList += ",Name"
                            fieldsValues += ",@Name"
                        End If
                        If currenc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(currenc.IsActive))
                            fieldsList += ",IsActive"
                            fieldsValues += ",@IsActive"
                        End If
                        If currenc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", currenc.CurrencyCode)
                            fieldsList += ",CurrencyCode"
                            fieldsValues += ",@CurrencyCode"
                        End If
                        If currenc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", currenc.ThousandSeparator)
                            fieldsList += ",ThousandSeparator"
                            fieldsValues += ",@ThousandSeparator"
                        End If
                        If currenc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", currenc.ThousandSeparatorGrouping)
                            fieldsList += ",ThousandSeparatorGrouping"
                            fieldsValues += ",@ThousandSeparatorGrouping"
                        End If
                        If currenc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", currenc.DecimalPlaces)
                            fieldsList += ",DecimalPlaces"
                            fieldsValues += ",@DecimalPlaces"
                        End If
                        If currenc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", currenc.DecimalSeparator)
                            fieldsList += ",DecimalSeparator"
                            fieldsValues += ",@DecimalSeparator"
                        End If
                        If currenc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(currenc.IsUserDefinedCurrency))
                            fieldsList += ",IsUserDefinedCurrency"
                            fieldsValues += ",@IsUserDefinedCurrency"
                        End If
                        If currenc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(currenc.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            fieldsList += ",ExchangeRate"
                            fieldsValues += ",@ExchangeRate"
                        End If
                        If currenc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(currenc.AsOfDate))
                            fieldsList += ",AsOfDate"
                            fieldsValues += ",@AsOfDate"
                        End If
                        If currenc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", currenc.UserData)
                            fieldsList += ",UserData"
                            fieldsValues += ",@UserData"
                        End If

                        ' Example: a record with only ListID and Name gives "INSERT INTO
                        ' [currency] ( ListID,Name ) VALUES ( @ListID,@Name )".
                        QueryMain += fieldsList & " ) VALUES ( " & fieldsValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = QueryMain
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' commandAccess is a field used by both branches, so this disposes whichever
                ' command was live when the row failed; QueryMain is still "" when the failure
                ' came from the count query.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & currenc.ListID & ". " & QueryMain & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same upsert as AccessPopulate over oConnSQL, also used for Azure. SqlClient binds parameters
    ''' by name, so the order of the AddWithValue calls need not follow the SQL text, but each
    ''' placeholder still needs its parameter.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim strPopulate As String = ""
        Dim QueryMain As String = ""
        Dim fieldsList As String = ""
        Dim fieldsValues As String = ""
        ' Starts at 0, so until a count query runs the first row goes to the INSERT branch.
        Dim RowCount As Object = 0
        For Each currenc As Currency In currencyList
            Try
                'either tranman is off and/or the finalizeintegrator is used thus we need to delete previous records
                'use this and not do a delete sql command to avoid conflict with the user
                If gCancel = True Then 'Check if Cancel was requested
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                QueryMain = ""
                RaiseEvent StatusEvent("Sending to database: " & "Currency")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Applies for any type of Tran Manipulation.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    strPopulate = "SELECT COUNT(*) FROM [currency] WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(strPopulate, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(currenc.ListID, ""))
                    ' ExecuteScalar returns the single COUNT value, read through the Object
                    ' RowCount below.
                    RowCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If
                If RowCount > 0 Then 'exist then update
                    QueryMain = "UPDATE currency Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If currenc.TimeCreated <> "" Then
                            ' AddWithValue infers the SQL type from the .NET value, so dates go as
                            ' DateTime, flags as Boolean, ExchangeRate as Decimal and the other
                            ' fields as strings.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(currenc.TimeCreated))
                            QueryMain += "TimeCreated=@TimeCreated"
                        End If
                        If currenc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(currenc.TimeModified))
                            QueryMain += ",TimeModified=@TimeModified"
                        End If
                        If currenc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", currenc.EditSequence)
                            QueryMain += ",EditSequence=@EditSequence"
                        End If
                        If currenc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", currenc.Name)
                            QueryMain += ",Name=@Name"
                        End If
                        If currenc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(currenc.IsActive))
                            QueryMain += ",IsActive=@IsActive"
                        End If
                        If currenc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", currenc.CurrencyCode)
                            QueryMain += ",CurrencyCode=@CurrencyCode"
                        End If
                        If currenc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", currenc.ThousandSeparator)
                            QueryMain += ",ThousandSeparator=@ThousandSeparator"
                        End If
                        If currenc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", currenc.ThousandSeparatorGrouping)
                            QueryMain += ",ThousandSeparatorGrouping=@ThousandSeparatorGrouping"
                        End If
                        If currenc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", currenc.DecimalPlaces)
                            QueryMain += ",DecimalPlaces=@DecimalPlaces"
                        End If
                        If currenc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", currenc.DecimalSeparator)
                            QueryMain += ",DecimalSeparator=@DecimalSeparator"
                        End If
                        If currenc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(currenc.IsUserDefinedCurrency))
                            QueryMain += ",IsUserDefinedCurrency=@IsUserDefinedCurrency"
                        End If
                        If currenc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(currenc.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            QueryMain += ",ExchangeRate=@ExchangeRate"
                        End If
                        If currenc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(currenc.AsOfDate))
                            QueryMain += ",AsOfDate=@AsOfDate"
                        End If

                        .Parameters.AddWithValue("@LSData", "")
                        QueryMain += ",LSData=@LSData"
                        ' Same leading-comma cleanup as in AccessPopulate, needed whenever
                        ' TimeCreated is empty.
                        QueryMain = QueryMain.Replace("UPDATE currency Set ,", "UPDATE currency Set ")
                        If currenc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", currenc.UserData)
                            QueryMain += ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(currenc.ListID, ""))
                        QueryMain += " WHERE ListID=@ListID"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = QueryMain

                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    fieldsList = ""
                    fieldsValues = ""
                    QueryMain = "INSERT INTO [currency] ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If currenc.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", currenc.ListID)
                            fieldsList += "ListID"
                            fieldsValues += "@ListID"
                        End If
                        If currenc.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(currenc.TimeCreated))
                            fieldsList += ",TimeCreated"
                            fieldsValues += ",@TimeCreated"
                        End If
                        If currenc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(currenc.TimeModified))
                            fieldsList += ",TimeModified"
                            fieldsValues += ",@TimeModified"
                        End If
                        If currenc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", currenc.EditSequence)
                            fieldsList += ",EditSequence"
                            fieldsValues += ",@EditSequence"
                        End If
                        If currenc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", currenc.Name)
                            fieldsList += ",Name"
                            fieldsValues += ",@Name"
                        End If
                        If currenc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(currenc.IsActive))
                            fieldsList += ",IsActive"
                            fieldsValues += ",@IsActive"
                        End If
                        If currenc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", currenc.CurrencyCode)
                            fieldsList += ",CurrencyCode"
                            fieldsValues += ",@CurrencyCode"
                        End If
                        If currenc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", currenc.ThousandSeparator)
                            fieldsList += ",ThousandSeparator"
                            fieldsValues += ",@ThousandSeparator"
                        End If
                        If currenc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", currenc.ThousandSeparatorGrouping)
                            fieldsList += ",ThousandSeparatorGrouping"
                            fieldsValues += ",@ThousandSeparatorGrouping"
                        End If
                        If currenc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", currenc.DecimalPlaces)
                            fieldsList += ",DecimalPlaces"
                            fieldsValues += ",@DecimalPlaces"
                        End If
                        If currenc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", currenc.DecimalSeparator)
                            fieldsList += ",DecimalSeparator"
                            fieldsValues += ",@DecimalSeparator"
                        End If
                        If currenc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(currenc.IsUserDefinedCurrency))
                            fieldsList += ",IsUserDefinedCurrency"
                            fieldsValues += ",@IsUserDefinedCurrency"
                        End If
                        If currenc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(currenc.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            fieldsList += ",ExchangeRate"
                            fieldsValues += ",@ExchangeRate"
                        End If
                        If currenc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(currenc.AsOfDate))
                            fieldsList += ",AsOfDate"
                            fieldsValues += ",@AsOfDate"
                        End If
                        If currenc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", currenc.UserData)
                            fieldsList += ",UserData"
                            fieldsValues += ",@UserData"
                        End If

                        ' Example: ListID, Name and CurrencyCode give "INSERT INTO [currency] (
                        ' ListID,Name,CurrencyCode ) VALUES ( @ListID,@Name,@CurrencyCode )".
                        QueryMain += fieldsList & " ) VALUES ( " & fieldsValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = QueryMain
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' Disposes the command live at the time of failure, then logs the row's ListID
                ' with the SQL text built so far.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & currenc.ListID & ". " & QueryMain & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same upsert for MySQL over oConnMySQL; table names are quoted with backticks instead of
    ''' square brackets, and the parameters use @ names as in the SQL Server writer.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim strPopulate As String = ""
        Dim QueryMain As String = ""
        Dim fieldsList As String = ""
        Dim fieldsValues As String = ""
        Dim RowCount As Object = 0
        For Each currenc As Currency In currencyList
            Try
                'either tranman is off and/or the finalizeintegrator is used thus we need to delete previous records
                'use this and not do a delete sql command to avoid conflict with the user
                If gCancel = True Then 'Check if Cancel was requested
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                QueryMain = ""
                RaiseEvent StatusEvent("Sending to database: " & "Currency")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Applies for any type of Tran Manipulation.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    strPopulate = "SELECT COUNT(*) FROM `currency` WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(strPopulate, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(currenc.ListID, ""))
                    ' The COUNT result decides the branch below, as in the other writers.
                    RowCount = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If
                If RowCount > 0 Then 'exist then update
                    QueryMain = "UPDATE `currency` Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If currenc.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(currenc.TimeCreated))
                            QueryMain += "TimeCreated=@TimeCreated"
                        End If
                        If currenc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(currenc.TimeModified))
                            QueryMain += ",TimeModified=@TimeModified"
                        End If
                        If currenc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", currenc.EditSequence)
                            QueryMain += ",EditSequence=@EditSequence"
                        End If
                        If currenc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", currenc.Name)
                            QueryMain += ",Name=@Name"
                        End If
                        If currenc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(currenc.IsActive))
                            QueryMain += ",IsActive=@IsActive"
                        End If
                        If currenc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", currenc.CurrencyCode)
                            QueryMain += ",CurrencyCode=@CurrencyCode"
                        End If
                        If currenc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", currenc.ThousandSeparator)
                            QueryMain += ",ThousandSeparator=@ThousandSeparator"
                        End If
                        If currenc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", currenc.ThousandSeparatorGrouping)
                            QueryMain += ",ThousandSeparatorGrouping=@ThousandSeparatorGrouping"
                        End If
                        If currenc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", currenc.DecimalPlaces)
                            QueryMain += ",DecimalPlaces=@DecimalPlaces"
                        End If
                        If currenc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", currenc.DecimalSeparator)
                            QueryMain += ",DecimalSeparator=@DecimalSeparator"
                        End If
                        If currenc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(currenc.IsUserDefinedCurrency))
                            QueryMain += ",IsUserDefinedCurrency=@IsUserDefinedCurrency"
                        End If
                        If currenc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(currenc.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            QueryMain += ",ExchangeRate=@ExchangeRate"
                        End If
                        If currenc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(currenc.AsOfDate))
                            QueryMain += ",AsOfDate=@AsOfDate"
                        End If

                        .Parameters.AddWithValue("@LSData", "")
                        QueryMain += ",LSData=@LSData"
                        ' The search text uses the backtick form of the table name, matching the
                        ' start of the UPDATE built above.
                        QueryMain = QueryMain.Replace("UPDATE `currency` Set ,", "UPDATE `currency` Set ")
                        If currenc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", currenc.UserData)
                            QueryMain += ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(currenc.ListID, ""))
                        QueryMain += " WHERE ListID=@ListID"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = QueryMain

                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    fieldsList = ""
                    fieldsValues = ""
                    QueryMain = "INSERT INTO `currency` ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If currenc.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", currenc.ListID)
                            fieldsList += "ListID"
                            fieldsValues += "@ListID"
                        End If
                        If currenc.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(currenc.TimeCreated))
                            fieldsList += ",TimeCreated"
                            fieldsValues += ",@TimeCreated"
                        End If
                        If currenc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(currenc.TimeModified))
                            fieldsList += ",TimeModified"
                            fieldsValues += ",@TimeModified"
                        End If
                        If currenc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", currenc.EditSequence)
                            fieldsList += ",EditSequence"
                            fieldsValues += ",@EditSequence"
                        End If
                        If currenc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", currenc.Name)
                            fieldsList += ",Name"
                            fieldsValues += ",@Name"
                        End If
                        If currenc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(currenc.IsActive))
                            fieldsList += ",IsActive"
                            fieldsValues += ",@IsActive"
                        End If
                        If currenc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", currenc.CurrencyCode)
                            fieldsList += ",CurrencyCode"
                            fieldsValues += ",@CurrencyCode"
                        End If
                        If currenc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", currenc.ThousandSeparator)
                            fieldsList += ",ThousandSeparator"
                            fieldsValues += ",@ThousandSeparator"
                        End If
                        If currenc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", currenc.ThousandSeparatorGrouping)
                            fieldsList += ",ThousandSeparatorGrouping"
                            fieldsValues += ",@ThousandSeparatorGrouping"
                        End If
                        If currenc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", currenc.DecimalPlaces)
                            fieldsList += ",DecimalPlaces"
                            fieldsValues += ",@DecimalPlaces"
                        End If
                        If currenc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", currenc.DecimalSeparator)
                            fieldsList += ",DecimalSeparator"
                            fieldsValues += ",@DecimalSeparator"
                        End If
                        If currenc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(currenc.IsUserDefinedCurrency))
                            fieldsList += ",IsUserDefinedCurrency"
                            fieldsValues += ",@IsUserDefinedCurrency"
                        End If
                        If currenc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(currenc.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            fieldsList += ",ExchangeRate"
                            fieldsValues += ",@ExchangeRate"
                        End If
                        If currenc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(currenc.AsOfDate))
                            fieldsList += ",AsOfDate"
                            fieldsValues += ",@AsOfDate"
                        End If
                        If currenc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", currenc.UserData)
                            fieldsList += ",UserData"
                            fieldsValues += ",@UserData"
                        End If

                        ' The column and placeholder lists are joined in one statement; the INSERT
                        ' uses the backtick form of the table name.
                        QueryMain += fieldsList & " ) VALUES ( " & fieldsValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = QueryMain
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' Disposes the live command and logs the failing row with its partial SQL before
                ' the loop moves on.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & currenc.ListID & ". " & QueryMain & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same upsert for Oracle over oConnOracle, with :name placeholders and OracleParameter
    ''' objects. Unlike the other writers, IsActive and IsUserDefinedCurrency are passed as the text
    ''' from QuickBooks, not as Booleans. The command binds by position unless BindByName is set,
    ''' which it is not here, so parameters are added in placeholder order with ListID last.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim strPopulate As String = ""
        Dim QueryMain As String = ""
        Dim fieldsList As String = ""
        Dim fieldsValues As String = ""
        Dim RowCount As Object = 0
        For Each currenc As Currency In currencyList
            Try
                'either tranman is off and/or the finalizeintegrator is used thus we need to delete previous records
                'use this and not do a delete sql command to avoid conflict with the user
                If gCancel = True Then 'Check if Cancel was requested
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                QueryMain = ""
                RaiseEvent StatusEvent("Sending to database: " & "Currency")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Applies for any type of Tran Manipulation.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The table name is unquoted here, unlike the bracketed and backticked forms
                    ' in the other writers.
                    strPopulate = "SELECT COUNT(*) FROM currency WHERE ListID = :ListID"
                    commandOracle = New OADB.OracleCommand(strPopulate, oConnOracle)
                    commandOracle.Parameters.Add(New OADB.OracleParameter("ListID", If(currenc.ListID, "")))
                    RowCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If
                If RowCount > 0 Then 'exist then update
                    QueryMain = "UPDATE currency Set "
                    commandOracle = New OADB.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If currenc.TimeCreated <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("TimeCreated", Convert.ToDateTime(currenc.TimeCreated)))
                            QueryMain += "TimeCreated=:TimeCreated"
                        End If
                        If currenc.TimeModified <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("TimeModified", Convert.ToDateTime(currenc.TimeModified)))
                            QueryMain += ",TimeModified=:TimeModified"
                        End If
                        If currenc.EditSequence <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("EditSequence", currenc.EditSequence))
                            QueryMain += ",EditSequence=:EditSequence"
                        End If
                        If currenc.Name <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("Name", currenc.Name))
                            QueryMain += ",Name=:Name"
                        End If
                        If currenc.IsActive <> "" Then
                            ' Passed as the raw text, for example "true", not converted to Boolean
                            ' as in the other writers.
                            .Parameters.Add(New OADB.OracleParameter("IsActive", currenc.IsActive))
                            QueryMain += ",IsActive=:IsActive"
                        End If
                        If currenc.CurrencyCode <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("CurrencyCode", currenc.CurrencyCode))
                            QueryMain += ",CurrencyCode=:CurrencyCode"
                        End If
                        If currenc.ThousandSeparator <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("ThousandSeparator", currenc.ThousandSeparator))
                            QueryMain += ",ThousandSeparator=:ThousandSeparator"
                        End If
                        If currenc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("ThousandSeparatorGrouping", currenc.ThousandSeparatorGrouping))
                            QueryMain += ",ThousandSeparatorGrouping=:ThousandSeparatorGrouping"
                        End If
                        If currenc.DecimalPlaces <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("DecimalPlaces", currenc.DecimalPlaces))
                            QueryMain += ",DecimalPlaces=:DecimalPlaces"
                        End If
                        If currenc.DecimalSeparator <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("DecimalSeparator", currenc.DecimalSeparator))
                            QueryMain += ",DecimalSeparator=:DecimalSeparator"
                        End If
                        If currenc.IsUserDefinedCurrency <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("IsUserDefinedCurrency", currenc.IsUserDefinedCurrency))
                            QueryMain += ",IsUserDefinedCurrency=:IsUserDefinedCurrency"
                        End If
                        If currenc.ExchangeRate <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("ExchangeRate", Convert.ToDecimal(currenc.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            QueryMain += ",ExchangeRate=:ExchangeRate"
                        End If
                        If currenc.AsOfDate <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("AsOfDate", Convert.ToDateTime(currenc.AsOfDate)))
                            QueryMain += ",AsOfDate=:AsOfDate"
                        End If

                        .Parameters.Add(New OADB.OracleParameter("LSData", ""))
                        QueryMain += ",LSData=:LSData"
                        ' Same leading-comma cleanup; the search text uses the unquoted table name
                        ' to match this writer's UPDATE.
                        QueryMain = QueryMain.Replace("UPDATE currency Set ,", "UPDATE currency Set ")
                        If currenc.UserData <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("UserData", currenc.UserData))
                            QueryMain += ",UserData=:UserData"
                        End If

                        .Parameters.Add(New OADB.OracleParameter("ListID", If(currenc.ListID, "")))
                        QueryMain += " WHERE ListID=:ListID"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = QueryMain
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    fieldsList = ""
                    fieldsValues = ""
                    QueryMain = "INSERT INTO currency ( "
                    commandOracle = New OADB.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If currenc.ListID <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("ListID", currenc.ListID))
                            fieldsList += "ListID"
                            fieldsValues += ":ListID"
                        End If
                        If currenc.TimeCreated <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("TimeCreated", Convert.ToDateTime(currenc.TimeCreated)))
                            fieldsList += ",TimeCreated"
                            fieldsValues += ",:TimeCreated"
                        End If
                        If currenc.TimeModified <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("TimeModified", Convert.ToDateTime(currenc.TimeModified)))
                            fieldsList += ",TimeModified"
                            fieldsValues += ",:TimeModified"
                        End If
                        If currenc.EditSequence <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("EditSequence", currenc.EditSequence))
                            fieldsList += ",EditSequence"
                            fieldsValues += ",:EditSequence"
                        End If
                        If currenc.Name <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("Name", currenc.Name))
                            fieldsList += ",Name"
                            fieldsValues += ",:Name"
                        End If
                        If currenc.IsActive <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("IsActive", currenc.IsActive))
                            fieldsList += ",IsActive"
                            fieldsValues += ",:IsActive"
                        End If
                        If currenc.CurrencyCode <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("CurrencyCode", currenc.CurrencyCode))
                            fieldsList += ",CurrencyCode"
                            fieldsValues += ",:CurrencyCode"
                        End If
                        If currenc.ThousandSeparator <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("ThousandSeparator", currenc.ThousandSeparator))
                            fieldsList += ",ThousandSeparator"
                            fieldsValues += ",:ThousandSeparator"
                        End If
                        If currenc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("ThousandSeparatorGrouping", currenc.ThousandSeparatorGrouping))
                            fieldsList += ",ThousandSeparatorGrouping"
                            fieldsValues += ",:ThousandSeparatorGrouping"
                        End If
                        If currenc.DecimalPlaces <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("DecimalPlaces", currenc.DecimalPlaces))
                            fieldsList += ",DecimalPlaces"
                            fieldsValues += ",:DecimalPlaces"
                        End If
                        If currenc.DecimalSeparator <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("DecimalSeparator", currenc.DecimalSeparator))
                            fieldsList += ",DecimalSeparator"
                            fieldsValues += ",:DecimalSeparator"
                        End If
                        If currenc.IsUserDefinedCurrency <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("IsUserDefinedCurrency", currenc.IsUserDefinedCurrency))
                            fieldsList += ",IsUserDefinedCurrency"
                            fieldsValues += ",:IsUserDefinedCurrency"
                        End If
                        If currenc.ExchangeRate <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("ExchangeRate", Convert.ToDecimal(currenc.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            fieldsList += ",ExchangeRate"
                            fieldsValues += ",:ExchangeRate"
                        End If
                        If currenc.AsOfDate <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("AsOfDate", Convert.ToDateTime(currenc.AsOfDate)))
                            fieldsList += ",AsOfDate"
                            fieldsValues += ",:AsOfDate"
                        End If
                        If currenc.UserData <> "" Then
                            .Parameters.Add(New OADB.OracleParameter("UserData", currenc.UserData))
                            fieldsList += ",UserData"
                            fieldsValues += ",:UserData"
                        End If

                        QueryMain += fieldsList & " ) VALUES ( " & fieldsValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = QueryMain
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' Disposes the live command and logs the failing row with its partial SQL; the
                ' loop then continues with the next record.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle db. ListID:" & currenc.ListID & ". " & QueryMain & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Parses a reply into Currency records appended to the given list, so callers pass either
    ''' currencyList or a throwaway list. The reply is _Response when given, else gResponse; the Rs
    ''' element sought is CurrencyAddRs when _AddRs is True, CurrencyModRs when only _ModRs is True,
    ''' otherwise CurrencyQueryRs. The first matching Rs is kept in gResponseNode, and a negative
    ''' gStatusCode skips parsing.
    ''' </summary>
    Private Sub WalkCurrencyQueryRs(ByVal _tempCurrency As List(Of Currency), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            glog.LogEntry(gInfo, "Parsing Currency Response.", gMyName)
            Dim doc As New XmlDocument
            If _Response <> "" Then
                doc.LoadXml(_Response)
            Else
                doc.LoadXml(gResponse)
            End If
            Dim oNodeList As XmlNodeList
            If _AddRs Then
                oNodeList = doc.GetElementsByTagName("CurrencyAddRs")
            ElseIf _ModRs Then
                oNodeList = doc.GetElementsByTagName("CurrencyModRs")
            Else
                oNodeList = doc.GetElementsByTagName("CurrencyQueryRs")
            End If
            If oNodeList.Count > 0 Then
                gResponseNode = oNodeList.Item(0)
                ' The code is read from gStatusCode, not from the Rs element; text that is not a
                ' number throws here and the Catch logs it with no records added. Zero and
                ' positive codes both go on to parse.
                Dim statuscode As Integer = Convert.ToInt32(gStatusCode)
                Dim ret As XmlNodeList
                If statuscode < 0 Then 'error
                    Exit Sub
                Else 'statuscode >= 0 
                    ' An XPath that starts with // searches the whole document, not only below
                    ' gResponseNode, so every CurrencyRet in the reply is read; a reply with three
                    ' Ret elements gives three records.
                    ret = gResponseNode.SelectNodes("//CurrencyRet")
                    For i As Integer = 0 To ret.Count - 1
                        Dim CurrencyRet As XmlNode = ret.Item(i)
                        WalkCurrencyRet(CurrencyRet, _tempCurrency)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Currency Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkCurrencyQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the child elements of one CurrencyRet into a new Currency as raw text and appends it.
    ''' A missing child leaves that property as a new Currency has it, and the four format values
    ''' are read from the nested CurrencyFormat element. UserData and Operation are never set here,
    ''' which is why callers copy gUserData onto the parsed record afterwards.
    ''' </summary>
    Private Sub WalkCurrencyRet(ByVal CurrencyRet As XmlNode, ByVal _tempCurrency As List(Of Currency))
        Try
            If CurrencyRet Is Nothing Then Exit Sub
            Dim _currency As New Currency
            With _currency
                ' Each field is looked up twice, once to test that the node exists and once to
                ' read its InnerText.
                If CurrencyRet.SelectSingleNode("./ListID") Is Nothing = False Then .ListID = CurrencyRet.SelectSingleNode("./ListID").InnerText
                If CurrencyRet.SelectSingleNode("./TimeCreated") Is Nothing = False Then .TimeCreated = CurrencyRet.SelectSingleNode("./TimeCreated").InnerText
                If CurrencyRet.SelectSingleNode("./TimeModified") Is Nothing = False Then .TimeModified = CurrencyRet.SelectSingleNode("./TimeModified").InnerText
                If CurrencyRet.SelectSingleNode("./EditSequence") Is Nothing = False Then .EditSequence = CurrencyRet.SelectSingleNode("./EditSequence").InnerText
                If CurrencyRet.SelectSingleNode("./Name") Is Nothing = False Then .Name = CurrencyRet.SelectSingleNode("./Name").InnerText
                If CurrencyRet.SelectSingleNode("./IsActive") Is Nothing = False Then .IsActive = CurrencyRet.SelectSingleNode("./IsActive").InnerText
                If CurrencyRet.SelectSingleNode("./CurrencyCode") Is Nothing = False Then .CurrencyCode = CurrencyRet.SelectSingleNode("./CurrencyCode").InnerText
                ' The four formatting values sit one level deeper, under CurrencyFormat, so their
                ' paths include that element.
                If CurrencyRet.SelectSingleNode("./CurrencyFormat/ThousandSeparator") Is Nothing = False Then .ThousandSeparator = CurrencyRet.SelectSingleNode("./CurrencyFormat/ThousandSeparator").InnerText
                If CurrencyRet.SelectSingleNode("./CurrencyFormat/ThousandSeparatorGrouping") Is Nothing = False Then .ThousandSeparatorGrouping = CurrencyRet.SelectSingleNode("./CurrencyFormat/ThousandSeparatorGrouping").InnerText
                If CurrencyRet.SelectSingleNode("./CurrencyFormat/DecimalPlaces") Is Nothing = False Then .DecimalPlaces = CurrencyRet.SelectSingleNode("./CurrencyFormat/DecimalPlaces").InnerText
                If CurrencyRet.SelectSingleNode("./CurrencyFormat/DecimalSeparator") Is Nothing = False Then .DecimalSeparator = CurrencyRet.SelectSingleNode("./CurrencyFormat/DecimalSeparator").InnerText
                If CurrencyRet.SelectSingleNode("./IsUserDefinedCurrency") Is Nothing = False Then .IsUserDefinedCurrency = CurrencyRet.SelectSingleNode("./IsUserDefinedCurrency").InnerText
                If CurrencyRet.SelectSingleNode("./ExchangeRate") Is Nothing = False Then .ExchangeRate = CurrencyRet.SelectSingleNode("./ExchangeRate").InnerText
                If CurrencyRet.SelectSingleNode("./AsOfDate") Is Nothing = False Then .AsOfDate = CurrencyRet.SelectSingleNode("./AsOfDate").InnerText
            End With

            ' The record is added only after all fields are read, so an exception partway through
            ' leaves the list unchanged.
            _tempCurrency.Add(_currency)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkCurrencyRet", ex.Message, "")
        End Try
    End Sub
End Class
