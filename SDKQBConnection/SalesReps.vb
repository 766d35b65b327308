' Moves sales rep records between QuickBooks and a local database table, in both directions. The
' query methods build a SalesRepQueryRq in the shared XML builder and send it. They check the
' shared status globals, then parse the reply through WalkSalesRepQueryRs into salesRepList.
' Populate and RefreshFromQB fill that same list and pass it to SendResponseToDatabase, which
' picks an Access, SQL Server, MySQL or Oracle writer to update or insert each row. UpdateQB and
' UpdateQuickBooks go the other way, sending add, modify and delete requests one record at a time.
' All steps share process-wide connection, cancel, response and status globals, and each step
' reads what the step before it left there.
Option Explicit On

Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Xml

Public Class SalesReps
    ''' <summary>
    ''' Working list shared by the query methods, the XML walk and the database writers. Each query
    ''' or populate assigns a fresh list here, WalkSalesRepQueryRs appends to it, and the writers
    ''' send whatever it holds. A list returned by a query method is this same object. A later call
    ''' assigns a new list to the field rather than clearing the one the caller already holds.
    ''' </summary>
    Public salesRepList As List(Of SalesRep) = New List(Of SalesRep)
    ''' <summary>
    ''' Filled only by UpdateQB, with the database rows that carry an add, update or delete
    ''' operation. It is rebuilt from scratch on each UpdateQB call.
    ''' </summary>
    Public salesRepListToUpd As List(Of SalesRep) = New List(Of SalesRep)
    ''' <summary>
    ''' Copies of the shared status globals. The query methods set them only after the status check
    ''' has passed, so a failed query leaves the previous values here.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""
    ''' <summary>
    ''' Name used for the QuickBooks request and response tags, in error records and in trace calls.
    ''' Database helpers get TableNameDB instead.
    ''' </summary>
    Public Const TableNameQB As String = "SalesRep"
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in delete append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' Table name passed to the database helpers. The SQL text built in the writers names the
    ''' salesrep table literally rather than reading this constant.
    ''' </summary>
    Public Const TableNameDB As String = "salesrep"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.SalesRep
    ''' <summary>
    ''' Flags that tell callers which operations this table accepts and that it takes a full
    ''' populate.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' StatusEvent carries progress text, and RecordEvent passes a running count with its total.
    ''' CancelEvent fires each time a check of gCancel stops the work. ErrorEvent carries the same
    ''' text that the query methods put into errorMsg, prefixed with the table name.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Event CancelEvent()
    Public Event ErrorEvent(ByVal _Message As String)
    ''' <summary>
    ''' Errors collected by UpdateQuickBooks and its helpers AddSetRecords and UpdateRecords. The
    ''' UpdateQB path passes Nothing to NewError instead, so its errors do not land in this list.
    ''' </summary>
    Private errorList As New List(Of ErrorClass)
    Public Sub ClearErrorList()
        ' Assigns a new list rather than clearing the old one, so a list obtained earlier from
        ' GetErrorList keeps its entries.
        errorList = New List(Of ErrorClass)
    End Sub
    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)
        Get
            ' Returns the live list, not a copy. Entries added by later calls appear in it until
            ' ClearErrorList swaps in a new list.
            Return errorList
        End Get
    End Property

    '************************************************************************
    'SalesRep Table allows query.
    '************************************************************************
    Public Function GetAllSalesReps(Optional ActiveStatus As Enumerations.qbActiveStatus = Enumerations.qbActiveStatus.All, Optional ByRef errorMsg As String = "") As List(Of SalesRep)
        ' Asks QuickBooks for every sales rep, filtered only by active status. All the query
        ' methods in this class run the same steps in this order: connection check, cancel check,
        ' build and send, cancel check, empty-reply check, status parse, walk. Every failure path
        ' returns a new empty list. An empty result alone therefore does not tell a failure from a
        ' query with no rows; errorMsg and ErrorEvent tell them apart.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesRep table: Error: No QuickBooks connection was found")
                Return New List(Of SalesRep)
            End If

            ' The field is replaced before the request goes out, so even a cancel straight after
            ' this leaves salesRepList empty instead of holding the previous results.
            salesRepList = New List(Of SalesRep)

            '-----Query QB for all SalesRep records-----
            Dim idList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            ' A fresh builder is created before the request and another one right after sending,
            ' so the next caller of gXmlBuilder starts from an empty request.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesRepQueryRq", "", "", "")
                ' The enum value is turned into its QuickBooks XML text through the shared enum
                ' table. With no argument the request asks for All.
                .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
                .EndAggregate("SalesRepQueryRq")
                ' NewSendRequest sends the finished request and returns the reply text. The reply
                ' goes into the global gResponse, which GetAttributes and the walk read
                ' afterwards.
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            ' An empty reply means the send itself failed. The message is built from gError and
            ' gStatusMessage, and the status parse is skipped.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            ' After GetAttributes reads the reply for this table, only gStatusCode "0" counts as
            ' success. Any other code, warnings included, returns an empty list with the error
            ' text.
            GetAttributes(TableNameQB)

            If gStatusCode <> "0" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            ' The public status fields are copied only on this success path, after the status
            ' check has passed.
            StatusCode = gStatusCode 'code Successful
            StatusSeverity = gStatusSeverity 'Info
            StatusMessage = gStatusMessage

            ' No reply string is passed, so the walk parses gResponse, the reply to the request
            ' just sent, and appends to the fresh salesRepList.
            WalkSalesRepQueryRs(salesRepList)
            Return salesRepList

        Catch ex As Exception
            errorMsg = "SalesRep table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesRep table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesRep)
        End Try
    End Function
    Public Function GetSalesRepsByListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesRep)
        ' Queries sales reps by ListID. The optional list and the single ListID are merged into
        ' one request that carries one ListID element per value.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesRep table: Error: No QuickBooks connection was found")
                Return New List(Of SalesRep)
            End If

            salesRepList = New List(Of SalesRep)

            '-----Query QB for records-----
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            ' The caller's list is copied, so appending the single ListID never changes it.
            ' Example: ListIDs with two values plus a ListID gives three ListID elements, the
            ' single one last. IsNothing is False for an empty string, so passing an empty ListID
            ' still adds an empty ListID element. Only Nothing leaves it out.
            Dim listIDtoFind As New List(Of String)
            If IsNothing(ListIDs) = False Then
                listIDtoFind = New List(Of String)(ListIDs)
            End If
            If IsNothing(ListID) = False Then
                listIDtoFind.Add(ListID)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesRepQueryRq", "", "", "")
                ' With both arguments Nothing the loop adds no element, and the request goes out
                ' with no ListID filter at all.
                For Each strItem In listIDtoFind
                    .CreateElement("ListID", strItem)
                Next strItem
                .EndAggregate("SalesRepQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode <> "0" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            StatusCode = gStatusCode 'code Successful
            StatusSeverity = gStatusSeverity 'Info
            StatusMessage = gStatusMessage

            WalkSalesRepQueryRs(salesRepList)
            Return salesRepList

        Catch ex As Exception
            errorMsg = "SalesRep table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesRep table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesRep)
        End Try
    End Function
    Public Function GetSalesRepsByFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesRep)
        ' Queries by FullName. The optional list and the single name are merged the same way
        ' GetSalesRepsByListIDs merges ListIDs, and the rest of the flow is the shared query
        ' sequence.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesRep table: Error: No QuickBooks connection was found")
                Return New List(Of SalesRep)
            End If

            salesRepList = New List(Of SalesRep)

            '-----Query QB for records-----
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            Dim FullNameToFind As New List(Of String)
            If IsNothing(FullNames) = False Then
                FullNameToFind = New List(Of String)(FullNames)
            End If
            If IsNothing(FullName) = False Then
                FullNameToFind.Add(FullName)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesRepQueryRq", "", "", "")
                ' One FullName element per name, in list order, with the single name last. An
                ' empty-string name is sent as an empty FullName element, because only Nothing is
                ' left out.
                For Each strItem In FullNameToFind
                    .CreateElement("FullName", strItem)
                Next strItem
                .EndAggregate("SalesRepQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode <> "0" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            StatusCode = gStatusCode 'code Successful
            StatusSeverity = gStatusSeverity 'Info
            StatusMessage = gStatusMessage

            WalkSalesRepQueryRs(salesRepList)
            Return salesRepList

        Catch ex As Exception
            errorMsg = "SalesRep table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesRep table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesRep)
        End Try
    End Function
    Public Function GetSalesRepsByDateRange(ByVal FromModifiedDate As DateTime, ByVal ToModifiedDate As DateTime, Optional ByRef errorMsg As String = "") As List(Of SalesRep)
        ' Queries the sales reps whose modification time falls between the two dates, sent as
        ' FromModifiedDate and ToModifiedDate elements.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesRep table: Error: No QuickBooks connection was found")
                Return New List(Of SalesRep)
            End If

            ' The range must be strictly increasing. Equal From and To values are rejected just
            ' like a reversed pair, before any request is built.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("SalesRep table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of SalesRep)
            End If

            salesRepList = New List(Of SalesRep)


            '-----Query QB for records for a date range-----
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesRepQueryRq", "", "", "")
                ' Each date goes through its default ToString text and then QBFormatDate, which
                ' produces the text placed in the element.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("SalesRepQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode <> "0" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            StatusCode = gStatusCode 'code Successful
            StatusSeverity = gStatusSeverity 'Info
            StatusMessage = gStatusMessage

            WalkSalesRepQueryRs(salesRepList)
            Return salesRepList

        Catch ex As Exception
            errorMsg = "SalesRep table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesRep table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesRep)
        End Try
    End Function
    Public Function GetSalesRepByName(ByVal Name As String, ByVal MatchCriterion As Enumerations.qbMatchCriterion, Optional ByRef errorMsg As String = "") As List(Of SalesRep)
        ' Queries by name with a match rule. MatchCriterion picks how Name is compared, and it is
        ' turned into its XML text through the shared enum table.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesRep table: Error: No QuickBooks connection was found")
                Return New List(Of SalesRep)
            End If

            salesRepList = New List(Of SalesRep)

            '-----Query QB for records-----
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesRepQueryRq", "", "", "")
                ' MatchCriterion comes before Name inside the NameFilter aggregate, and the
                ' aggregate is nested inside the query request.
                .OpenAggregateOnly("NameFilter", "", "", "")
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                .CreateElement("Name", Name)
                .EndAggregate("NameFilter")
                .EndAggregate("SalesRepQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode <> "0" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            StatusCode = gStatusCode 'code Successful
            StatusSeverity = gStatusSeverity 'Info
            StatusMessage = gStatusMessage

            WalkSalesRepQueryRs(salesRepList)
            Return salesRepList

        Catch ex As Exception
            errorMsg = "SalesRep table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesRep table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesRep)
        End Try
    End Function
    Public Function GetSalesRepByNameRange(ByVal FromName As String, ByVal ToName As String, Optional ByRef errorMsg As String = "") As List(Of SalesRep)
        ' Queries the sales reps whose names fall between two bounds, using a NameRangeFilter in
        ' place of a NameFilter.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesRep table: Error: No QuickBooks connection was found")
                Return New List(Of SalesRep)
            End If

            salesRepList = New List(Of SalesRep)

            '-----Query QB for records-----
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesRepQueryRq", "", "", "")
                ' The aggregate is always opened and closed. With both names empty it is sent with
                ' no children.
                .OpenAggregateOnly("NameRangeFilter", "", "", "")
                ' FromName and ToName are sent as given, an empty one left out, with no check that
                ' FromName sorts before ToName.
                If FromName <> "" Then .CreateElement("FromName", FromName)
                If ToName <> "" Then .CreateElement("ToName", ToName)
                .EndAggregate("NameRangeFilter")
                .EndAggregate("SalesRepQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            GetAttributes(TableNameQB)

            If gStatusCode <> "0" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesRep)
            End If

            StatusCode = gStatusCode 'code Successful
            StatusSeverity = gStatusSeverity 'Info
            StatusMessage = gStatusMessage

            WalkSalesRepQueryRs(salesRepList)
            Return salesRepList

        Catch ex As Exception
            errorMsg = "SalesRep table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesRep table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesRep)
        End Try
    End Function
    Public Function DeleteSalesRepFromQuickBooksByListID(ByVal ListID As String, Optional ByRef errorMsg As String = "") As Boolean
        ' Deletes one sales rep in QuickBooks by ListID and returns True only when the status code
        ' is "0". It does not touch the database table; DeleteRecords handles that in the UpdateQB
        ' path.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesRep table: Error: No QuickBooks connection was found")
                Return False
            End If

            ' gError is cleared first, so the check below sees only an error raised by this
            ' delete.
            gError = ""

            ' The result is judged through three globals in turn. gError signals a send failure,
            ' gResponseQBError an error reported in the reply, and then gStatusCode, where only
            ' "0" counts as deleted.
            DeleteListRecordFromQB(ListID, TableNameQB)

            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted.ListID: " & ListID)
                Return True
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesRep table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

        Catch ex As Exception
            errorMsg = "SalesRep table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesRep table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try
    End Function

    '************************************************************************
    'SalesRep Table allows update using the local Database input data 'or' a new SalesRep instance created with data coming from another source.
    '************************************************************************
    Public Function AddToSalesRepList(ByVal _ListID As String, ByVal _Initial As String, ByVal _SalesRepEntityRef_ListID As String, ByVal _SalesRepEntityRef_FullName As String, Optional ByVal _TimeCreated As String = "", Optional ByVal _TimeModified As String = "", Optional ByVal _EditSequence As String = "", Optional ByVal _IsActive As String = "", Optional ByVal _UserData As String = "", Optional ByVal _Operation As String = "", Optional ByRef errorMsg As String = "") As SalesRep
        ' Builds a SalesRep from loose values, appends it to salesRepList and returns the same
        ' instance, so the caller can adjust it further. Nothing is validated here; the checks run
        ' when the record is sent. Operation later tells UpdateQuickBooks whether to add, update
        ' or delete the record.
        Try
            Dim tempSalesRep As New SalesRep
            With tempSalesRep
                .ListID = _ListID
                .Initial = _Initial
                .SalesRepEntityRef_ListID = _SalesRepEntityRef_ListID
                .SalesRepEntityRef_FullName = _SalesRepEntityRef_FullName
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .IsActive = _IsActive
                .UserData = _UserData
                .Operation = _Operation
            End With

            salesRepList.Add(tempSalesRep)
            Return tempSalesRep
        Catch ex As Exception
            RaiseEvent ErrorEvent("SalesRep table. ErrorExceptionMessage: " & ex.Message)
            ' On an exception the returned SalesRep is a new empty one that was never added to the
            ' list.
            Return New SalesRep
        End Try
    End Function
    Public Function UpdateQuickBooks(ByVal _SalesRep As SalesRep, Optional ByVal _SalesRepList As List(Of SalesRep) = Nothing) As List(Of SalesRep)
        ' Sends records built in code rather than read from the database. It returns the records
        ' QuickBooks sent back for successful adds and updates; deletes and failures add nothing
        ' to the result. Failures of single records go to errorList rather than being raised, so
        ' the caller reads GetErrorList after the call.
        Try
            If gConnected = False Then
                RaiseEvent ErrorEvent("SalesRep table: Error: No QuickBooks connection was found")
                Return New List(Of SalesRep)
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesRep)
            End If

            Dim tempSalesRepList As New List(Of SalesRep)

            Dim requestID As Integer = 1
            ' The caller's list is copied and the single record is appended last. Either argument
            ' may be Nothing, and with both Nothing the loop does no work.
            Dim tempSalesRepQBDB As New List(Of SalesRep)
            If IsNothing(_SalesRepList) = False Then
                tempSalesRepQBDB = New List(Of SalesRep)(_SalesRepList)
            End If
            If IsNothing(_SalesRep) = False Then
                tempSalesRepQBDB.Add(_SalesRep)
            End If

            For Each tempSalesRep As SalesRep In tempSalesRepQBDB
                Try
                    ' The reply globals are cleared for each record, so the success test below
                    ' sees only this record's reply. Example: a record whose Operation is not add,
                    ' update or delete sends nothing. gResponse stays empty and the record is
                    ' entered in errorList.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' gUserData carries the caller's UserData across the send so it can be put
                    ' back on the returned record. WalkSalesRepRet reads no UserData from the
                    ' reply.
                    gUserData = tempSalesRep.UserData

                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return New List(Of SalesRep)
                    End If

                    ' Operation is lower-cased before the compare, so Add, ADD and add all match.
                    ' A delete is sent and the loop moves on; nothing is returned for it and no
                    ' error entry is made here.
                    If LCase(tempSalesRep.Operation) = "delete" Then
                        DeleteListRecordFromQB(tempSalesRep.ListID, TableNameQB)
                        requestID = requestID + 1

                        Continue For
                    End If

                    If LCase(tempSalesRep.Operation) = "add" Then
                        AddSetRecords(tempSalesRep, requestID)
                    End If
                    If LCase(tempSalesRep.Operation) = "update" Then
                        UpdateRecords(tempSalesRep, requestID)
                    End If

                    ' The record counts as failed when the reply is empty, when the reply carries
                    ' error text, or when the status is not "0". The text recorded is
                    ' gResponseQBError, which is empty when only the status code failed.
                    If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                        NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, tempSalesRep.ListID, errorList)
                    Else
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            ' The walk reads the SalesRepAddRs or SalesRepModRs node that matches
                            ' the operation and appends the returned record. That record is then
                            ' the last item in the list and gets the caller's UserData back.
                            WalkSalesRepQueryRs(tempSalesRepList, gResponse, LCase(tempSalesRep.Operation) = "add", LCase(tempSalesRep.Operation) = "update")
                            tempSalesRepList(tempSalesRepList.Count - 1).UserData = gUserData
                        End If
                    End If

                    ' requestID rises once per record on every path, including deletes and the
                    ' catch below. Each request in the batch therefore carries a distinct number,
                    ' starting at 1.
                    requestID = requestID + 1

                Catch ex As Exception
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, tempSalesRep.ListID, errorList)
                    requestID = requestID + 1
                End Try
            Next

            Return tempSalesRepList

        Catch ex As Exception
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("SalesRep table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesRep)
        End Try
    End Function

    '************************************************************************
    'SalesRep Table allows update using the local Database input data 'or' a new SalesRep instance created with data coming from another source.
    '************************************************************************
    Private Sub AddSetRecords(ByVal _tempSalesRep As SalesRep, ByVal _requestID As Integer)
        ' Validates, builds and sends one add request for UpdateQuickBooks. A build error is
        ' stored in gResponseQBError so the caller's failure test sees it. A validation failure is
        ' entered in errorList here and nothing is sent, so gResponse stays empty.
        Try

            Dim errorRet As String = ""
            errorRet = _tempSalesRep.CheckBeforeSend_AddRq

            If errorRet = "" Then
                ' Header, record body and footer must be written into gXmlBuilder in this order
                ' before NewSendRequest sends the finished request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                Dim errorRet1 As String = _tempSalesRep.BuildXml_AddRq()
                If errorRet1 <> "" Then
                    gResponseQBError = errorRet1
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest
                ' The status globals are refreshed from the add reply and copied into the public
                ' status fields, whatever their value; UpdateQuickBooks judges success afterwards.
                GetAttributesFromAddRs(TableNameQB)

                StatusCode = gStatusCode 'code Successful
                StatusSeverity = gStatusSeverity 'Info
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "AddRecords", errorRet, _tempSalesRep.ListID, errorList)
                Exit Sub
            End If

        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempSalesRep.ListID, errorList)
        End Try

    End Sub
    Private Sub UpdateRecords(ByVal _tempSalesRep As SalesRep, ByVal _requestID As Integer)
        ' Same flow as AddSetRecords but for a modify request, with a resend loop driven by status
        ' code 3200.
        Try
            Dim errorRet As String = ""
            Dim errorRet1 As String = ""

            errorRet1 = _tempSalesRep.CheckBeforeSend_ModRq
            If errorRet1 = "" Then
tryAnotherTime:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                errorRet = _tempSalesRep.BuildXml_ModRq()
                If errorRet <> "" Then
                    gResponseQBError = errorRet
                    Exit Sub
                End If
                BuildXmlTableFooterModRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest

                GetAttributesFromModRs(TableNameQB)

                ' On status 3200 the EditSequence from the SalesRepModRs reply is copied onto the
                ' record, and the whole request is rebuilt and sent again from tryAnotherTime.
                ' This repeats for as long as the reply keeps returning 3200.
                If gStatusCode = "3200" Then
                    Dim tempsalesRepList As New List(Of SalesRep)
                    WalkSalesRepQueryRs(tempsalesRepList, gResponse, False, True)
                    _tempSalesRep.EditSequence = tempsalesRepList.First.EditSequence
                    GoTo tryAnotherTime
                End If

                StatusCode = gStatusCode 'code Successful
                StatusSeverity = gStatusSeverity 'Info
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "UpdateRecords", errorRet1, _tempSalesRep.ListID, errorList)
                Exit Sub
            End If

        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempSalesRep.ListID, errorList)
        End Try
    End Sub

    '************************************************************************
    'SalesRep Table allows download.
    '----Populate SalesRep Class and QB/POS SQL Server Database----
    '----Create a SalesRepList and send SalesRep records to database----
    '************************************************************************

    Public Function Populate() As Boolean
        ' Full download. It counts the records in QuickBooks, queries them all and writes them to
        ' the table. When gAppendData is "del", it empties or recreates the table first. It
        ' returns True only when the write pass ran to the end without a cancel. A zero count, a
        ' failed status or an exception returns False after logging.
        Try
            glog.LogEntry(gInfo, "Populating SalesRep Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating SalesRep Table.")

            ' gRecordSent counts rows handed to the writers and is reset again just before
            ' writing. Together with gtotalRecord it feeds RecordEvent.
            gRecordSent = 0
            salesRepList = New List(Of SalesRep)

            '-----Query QB for Record Count-----
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            'check for cancel
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The count arrives in gRetCount as text. A value of "0" skips the query and falls
            ' through to the messages at the end of the method.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            If gRetCount <> "0" Then
                '-----Query QB for Records-----
                RaiseEvent StatusEvent("Querying QuickBooks")

                'check for cancel
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")

                'check for cancel
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'error checking
                If gResponse = "" Then
                    glog.LogEntry(gError, "SalesRep: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    ' The trace is saved before the walk, from the raw reply still held in
                    ' gResponse.
                    TracePopulateSave(TableNameQB, "")
                    WalkSalesRepQueryRs(salesRepList)
                    RaiseEvent StatusEvent("Sending records to database")

                    'check for cancel
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If


                    gtotalRecord = salesRepList.Count
                    gRecordSent = 0
                    ' This check comes before the table cleanup below, so a failed connection
                    ' leaves the table as it was.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating SalesRep Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    'Clean up the database table before start. Delete all or create the table if not exists
                    AppendStartQuery(TableNameDB)

                    ' With "del", the table is either recreated through CreateTable, when tables
                    ' are built from scratch, or emptied of every row; in both cases the writers
                    ' then start from an empty table. Any other gAppendData value keeps the
                    ' existing rows.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' The writers stop early on cancel without reporting it, so gCancel is checked
                    ' again here. AppendEndQuery is skipped when they stopped.
                    SendResponseToDatabase()
                    If gCancel Then
                        Return False
                    End If

                    AppendEndQuery(TableNameDB)

                    Return True

                End If
            End If

            '-----Populate-----5. Update StatusMessage Return false
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' This block is reached when the count was zero or the status was not "0". This
                ' exact message text marks an empty or unsupported table and is logged as a
                ' warning; any other message is logged as an error.
                glog.LogEntry(gWarning, "SalesRep is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
            Else
                glog.LogEntry(gError, "Error Populating SalesRep Table. " & gStatusMessage, gMyName, False)
            End If
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating SalesRep Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating SalesRep Table. ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    '************************************************************************
    'SalesRep Table allows refresh.
    '----Refresh SalesRep Class and QB/POS SQL Server Database----
    '----Create a SalesRepList and send SalesRep records to database----
    '************************************************************************
    Public Function RefreshFromQB() As Boolean
        ' Incremental download. It first removes the rows whose ListIDs QuickBooks lists as
        ' deleted, then sends the refresh query and writes what comes back. Unlike Populate, it
        ' never empties the table and makes no count request first.
        Try
            glog.LogEntry(gInfo, "Refreshing SalesRep Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing SalesRep Table.")

            gRecordSent = 0
            salesRepList = New List(Of SalesRep)

            '-----Query QB for Record Count-----
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            'check for cancel
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '-----Query QB for Records-----
            RaiseEvent StatusEvent("Querying QuickBooks")

            'check for cancel
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The deleted-list pass runs first and the refresh request after it. The globals
            ' checked below were therefore last set by the refresh request, not by the
            ' deleted-list query.
            HandlesDeletedListFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")

            'check for cancel
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'error checking
            If gResponse = "" Then
                glog.LogEntry(gError, "SalesRep: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkSalesRepQueryRs(salesRepList)
                RaiseEvent StatusEvent("Sending records to database")

                'check for cancel
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = salesRepList.Count
                gRecordSent = 0

                ' mRefreshing is switched on only around this write and switched off right after,
                ' so a later Populate in delete mode inserts without a lookup again.
                mRefreshing = True
                SendResponseToDatabase()
                mRefreshing = False
                If gCancel Then
                    Return False
                End If

                Return True

            End If

            '-----Populate-----5. Update StatusMessage Return false
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' Two exact message texts, with and without the table prefix, are treated as no
                ' change and logged as information. Any other message counts as a refresh error.
                glog.LogEntry(gInfo, "SalesRep table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
            ElseIf gStatusMessage = "SalesRep table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
            Else
                glog.LogEntry(gError, "Error Refreshing SalesRep table. " & gStatusMessage, gMyName, False)
            End If
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing SalesRep table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    Private Sub HandlesDeletedListFromQB()
        ' Asks QuickBooks for the sales reps deleted from its list and deletes each matching table
        ' row by ListID. Errors are logged and recorded but not rethrown, so RefreshFromQB goes on
        ' with its query even when this step fails.
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()

            If gStatusCode = "0" Then
                Dim TraceSave As Boolean
                WalkListDeletedRetQueryRs()

                ' TraceSave starts False. A deleted record is written to the ListDeleted log only
                ' when TraceSave reads True after the delete call.
                TraceSave = False

                ' gListDeletedRetList is filled by WalkListDeletedRetQueryRs just above, and only
                ' the ListID of each entry is used.
                For Each fd As ListDeletedRet In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, fd.ListID, TraceSave)
                    If TraceSave = True Then
                        glog.LogEntry(gInfo, fd.PrintData, "ListDeleted", False)
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB SalesRep table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

    '************************************************************************
    'SalesRep Table allows update. 
    '--Process records that had being updated ,deleted, inserted in the database that have the operation field filled out in the database.
    '************************************************************************
    Public Function UpdateQB() As Boolean
        ' Pushes local changes to QuickBooks. It loads the rows marked for update, add and delete,
        ' then sends them one at a time. Each record's request and reply are stored under its
        ' ListID for TraceUpdateSave. It returns False only on cancel or an unexpected exception;
        ' a single record's failure is logged and the loop goes on.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. SalesRep table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. SalesRep table.")

            gRecordSent = 0

            Dim requestID As Integer = 1

            'Get all data that needs to be changed
            gResponseXmlList = New List(Of Tuple(Of String, String))
            ' Both trace lists are replaced at the start, so TraceUpdateSave at the end sees only
            ' this run.
            gRequestXmlList = New List(Of Tuple(Of String, String))

            salesRepListToUpd = New List(Of SalesRep)

            ' The three readers are read in this order, so the list holds updates first, then
            ' adds, then deletes, and records are sent in that order. Each reader is closed before
            ' the next is opened through the shared dataReaderObject.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempSalesRep As New SalesRep
                    tempSalesRep.SetDataFromDB(dataReaderObject)

                    salesRepListToUpd.Add(tempSalesRep)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempSalesRep As New SalesRep
                    tempSalesRep.SetDataFromDB(dataReaderObject)

                    salesRepListToUpd.Add(tempSalesRep)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempSalesRep As New SalesRep
                    tempSalesRep.SetDataFromDB(dataReaderObject)

                    salesRepListToUpd.Add(tempSalesRep)
                End While
                dataReaderObject.Close()
            End If

            'check for cancel
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Get Tables Counters
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            ' These totals are the second argument of RecordEvent. They come from the table entry
            ' for gCurrentTableNameDB, so they describe this table only when that global names it.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            'Process SalesRepListToUpd
            For Each _tempSalesRep As SalesRep In salesRepListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set per record because the helpers read
                    ' them: the first for error entries, the second to put UserData back on the
                    ' refreshed row.
                    gIDKEYUpdating = _tempSalesRep.ListID
                    gUserData = _tempSalesRep.UserData

                    'Delete Processing
                    If _tempSalesRep.Operation = "delete" Then
                        ' Operation is compared as stored here, so only the lower-case words
                        ' match. A row with any other value is skipped but still uses up a
                        ' requestID.
                        DeleteRecords(_tempSalesRep)
                    End If

                    'Add Processing
                    If _tempSalesRep.Operation = "add" Then
                        AddRecords(_tempSalesRep, requestID)
                    End If

                    'Modify Processing
                    If _tempSalesRep.Operation = "update" Then
                        ModRecords(_tempSalesRep, requestID)
                    End If

                    ' requestID goes up after every record, on success and in the catch. Cancel is
                    ' checked only after a record has finished, including its database refresh.
                    requestID = requestID + 1
                Catch ex As Exception
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks SalesRep table. ListID:" & _tempSalesRep.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try

                'check for cancel
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            'Trace Save
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks SalesRep table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
    Private Sub DeleteRecords(ByVal _tempSalesRep As SalesRep)
        ' Deletes one record in QuickBooks and, when gRefreshDatabase is set, the matching table
        ' row. When QuickBooks reports a failure, the row goes through SetOperationFieldListID and
        ' an error entry is made.
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteListRecordFromQB(_tempSalesRep.ListID, TableNameQB)

            ' The request and reply are stored even on failure. The reply entry joins the reply
            ' text and any error text, so either part may be empty.
            gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                ' gRecordDeleted is a running count across the whole run, paired with
                ' gRecordDeleteCount in RecordEvent.
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempSalesRep.ListID, gMyName, False)
                ' When gRefreshDatabase is off, the row stays in the table and only a warning is
                ' logged.
                If gRefreshDatabase = True Then
                    DeleteListRecordFromDB(TableNameDB, _tempSalesRep.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempSalesRep.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: SalesRep. Record: " & _tempSalesRep.ListID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. SalesRep table. ListID:" & _tempSalesRep.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    Private Sub AddRecords(ByVal _tempSalesRep As SalesRep, ByVal _requestID As Integer)
        ' Sends one add request built from a database row. On success with gRefreshDatabase set,
        ' the local row is replaced by the record QuickBooks returned. On a QuickBooks error the
        ' local row goes through SetOperationFieldListID. A validation error only writes trace,
        ' log and error entries.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim errorRet As String = ""
            errorRet = _tempSalesRep.CheckBeforeSend_AddRq

            If errorRet = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' When BuildXml_AddRq returns a message, the record is skipped here: nothing is
                ' sent and no trace, log or error entry is written for it.
                If _tempSalesRep.BuildXml_AddRq() <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult holds the reply's error text if there is any, otherwise the
                ' reply's severity. A successful database refresh below overwrites it with Added.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If


                gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gResponse & gResponseQBError))

                ' Success means a severity other than Error together with a non-empty reply, so
                ' warning severities count as success.
                If gStatusSeverity <> "Error" And gResponse <> "" Then


                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase = True Then
                        ' The row stored under the local ListID is removed first, then the row
                        ' from the SalesRepAddRs response is inserted, so the table ends up
                        ' holding the ListID that QuickBooks returned.
                        ' SendResponseToDatabase writes whatever salesRepList holds, so the list
                        ' is replaced with just this record. Anything it held before is dropped.
                        salesRepList = New List(Of SalesRep)
                        WalkSalesRepQueryRs(salesRepList, gResponse, True)
                        ' First throws when the response held no SalesRepRet. The outer catch then
                        ' logs the add as failed even though QuickBooks may already have accepted
                        ' it.
                        ' The record is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ID is marked so that it is not added again.
                        If salesRepList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                        salesRepList.First.UserData = gUserData
                        DeleteListRecordFromDB(TableNameDB, _tempSalesRep.ListID, False)
                        SendResponseToDatabase()

                        gOperationResult = "Added"
                        ' The operation field is set on the row under the ListID from the reply,
                        ' because the row under the local ListID was deleted above.
                        SetOperationFieldListID(TableNameDB, salesRepList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: SalesRep. " & gStatusMessage, gMyName, False)
                    SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A validation failure is still traced, with an empty request and the validation
                ' message in place of the reply.
                gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, errorRet))
                glog.LogEntry(gError, "SalesRep table. ListID: " & _tempSalesRep.ListID & ". Error . " & errorRet, gMyName, False)
                NewError(TableNameQB, "AddRecords", errorRet, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. SalesRep table. ListID:" & _tempSalesRep.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    Private Sub ModRecords(ByVal _tempSalesRep As SalesRep, ByVal _requestID As Integer)
        ' Sends one modify request built from a database row, with the same validation, tracing
        ' and failure handling as AddRecords. On success with gRefreshDatabase set, the row is
        ' updated in place from the SalesRepModRs reply rather than deleted and reinserted, since
        ' it keeps its ListID.
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim errorRet As String = ""
            Dim errorRet1 As String = ""

            errorRet1 = _tempSalesRep.CheckBeforeSend_ModRq

            If errorRet1 = "" Then
tryAnotherTime:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                If _tempSalesRep.BuildXml_ModRq() <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterModRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromModRs(TableNameQB)

                ' As in UpdateRecords, status 3200 copies the reply's EditSequence onto the record
                ' and resends from tryAnotherTime. The tracing below records only the last
                ' attempt.
                If gStatusCode = "3200" Then
                    Dim tempsalesRepList As New List(Of SalesRep)
                    WalkSalesRepQueryRs(tempsalesRepList, gResponse, False, True)
                    _tempSalesRep.EditSequence = tempsalesRepList.First.EditSequence
                    GoTo tryAnotherTime
                End If


                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gResponse & gResponseQBError))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    ' Set to Updated on every success, whereas AddRecords sets Added only after
                    ' its database refresh.
                    gOperationResult = "Updated"

                    If gRefreshDatabase = True Then
                        salesRepList = New List(Of SalesRep)
                        WalkSalesRepQueryRs(salesRepList, gResponse, False, True)
                        salesRepList.First.UserData = gUserData
                        ' The row exists already, so the writers must look it up and update it.
                        mRefreshing = True
                        SendResponseToDatabase()
                        mRefreshing = False
                        SetOperationFieldListID(TableNameDB, salesRepList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: SalesRep. " & gStatusMessage, gMyName, False)
                    SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, errorRet1))
                glog.LogEntry(gError, "SalesRep table. ListID: " & _tempSalesRep.ListID & ". Error . " & errorRet1, gMyName, False)
                NewError(TableNameQB, "ModRecords", errorRet1, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. SalesRep table. ListID:" & _tempSalesRep.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    '************************************************************************
    'Send records to database
    '************************************************************************
    Private Sub SendResponseToDatabase()
        ' Chooses the writer by database type. Azure goes through the SQL Server writer, which
        ' uses SqlClient commands. Any other type writes nothing. Every writer reads salesRepList,
        ' so the caller fills it first.
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate() 'Populate Sql Server Database table
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate() 'Populate Sql Server Database table
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate() 'Populate MySQL Database table
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate() 'Populate Oracle Database table
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending SalesRep Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
    Private Sub AccessPopulate()
        ' Writes each record of salesRepList to the Access table through OLE DB, choosing between
        ' UPDATE and INSERT for each record. Failures are handled per record: the command is
        ' disposed, the error is logged with the SQL text, and the loop moves on. gRowsUpdated and
        ' gRowsAdded count the rows written.
        Dim sqlstatement As String = ""
        Dim sqlstatement0 As String = ""
        Dim sqlstatementL As String = ""
        Dim sqlstatementR As String = ""
        Dim numrecords As Object = 0

        For Each _tempSalesRep As SalesRep In salesRepList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sqlstatement0 = ""

                RaiseEvent StatusEvent("Sending to database: SalesRep")

                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup runs only when UserData support is on, when gAppendData is empty, or
                ' during a refresh. None of these change inside the loop. When none holds,
                ' numrecords stays 0 for every record and each one is inserted, which suits a
                ' table Populate has just emptied.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    sqlstatement = "SELECT COUNT(*) FROM salesrep WHERE ListID = @ListID"
                    commandAccess = New System.Data.OleDb.OleDbCommand(sqlstatement, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", _tempSalesRep.ListID)
                    numrecords = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If

                ' numrecords is the Object returned by ExecuteScalar and is compared with late
                ' binding. A count of 1 or more takes the UPDATE path.
                If numrecords > 0 Then
                    'Update records on the Access database
                    sqlstatement0 = "UPDATE salesrep Set "
                    ' The SET list is built only from non-empty fields, so an empty value never
                    ' overwrites a stored one. Example: with TimeCreated empty the text begins
                    ' UPDATE salesrep Set ,TimeModified=..., and the Replace below drops the stray
                    ' comma. LSData is always set, so the SET list is never empty.
                    commandAccess = New System.Data.OleDb.OleDbCommand
                    With commandAccess
                        With .Parameters
                            .Clear()
                            If _tempSalesRep.TimeCreated <> "" Then
                                .AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                                sqlstatement0 = sqlstatement0 & "TimeCreated=@TimeCreated"
                            End If
                            If _tempSalesRep.TimeModified <> "" Then
                                .AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                                sqlstatement0 = sqlstatement0 & ",TimeModified=@TimeModified"
                            End If
                            If _tempSalesRep.EditSequence <> "" Then
                                .AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                                sqlstatement0 = sqlstatement0 & ",EditSequence=@EditSequence"
                            End If
                            If _tempSalesRep.Initial <> "" Then
                                .AddWithValue("@Initial", _tempSalesRep.Initial)
                                sqlstatement0 = sqlstatement0 & ",Initial=@Initial"
                            End If
                            If _tempSalesRep.IsActive <> "" Then
                                .AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                                sqlstatement0 = sqlstatement0 & ",IsActive=@IsActive"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                                .AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                                sqlstatement0 = sqlstatement0 & ",SalesRepEntityRef_ListID=@SalesRepEntityRef_ListID"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                                .AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                                sqlstatement0 = sqlstatement0 & ",SalesRepEntityRef_FullName=@SalesRepEntityRef_FullName"
                            End If

                            .AddWithValue("@LSData", "")
                            sqlstatement0 = sqlstatement0 & ",LSData=@LSData"

                            ' UserData is written only when non-empty. Records parsed from a reply
                            ' carry none unless a caller sets it, so a refresh leaves the stored
                            ' UserData as it is.
                            If _tempSalesRep.UserData <> "" Then
                                .AddWithValue("@UserData", _tempSalesRep.UserData)
                                sqlstatement0 = sqlstatement0 & ",UserData=@UserData"
                            End If

                            '----------------------------Finalize building the sqlQuery statement
                            ' ListID is added last because the WHERE clause is the last
                            ' placeholder in the text, and OLE DB pairs values with
                            ' placeholders by position.
                            .AddWithValue("@ListID", If(_tempSalesRep.ListID, ""))
                            sqlstatement0 = sqlstatement0 & " WHERE ListID=@ListID"
                            sqlstatement0 = sqlstatement0.Replace("UPDATE salesrep Set ,", "UPDATE salesrep Set ")

                        End With
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlstatement0
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'insert records on the Access database
                    sqlstatementL = ""
                    ' The column list and the placeholder list grow side by side, so the nth
                    ' column always matches the nth parameter added, which is the order OLE DB
                    ' binds by.
                    sqlstatementR = ""
                    sqlstatement0 = "INSERT INTO salesrep ( "
                    commandAccess = New System.Data.OleDb.OleDbCommand

                    With commandAccess
                        With .Parameters
                            .Clear()
                            If _tempSalesRep.ListID <> "" Then
                                .AddWithValue("@ListID", _tempSalesRep.ListID)
                                sqlstatementL = sqlstatementL & "ListID"
                                sqlstatementR = sqlstatementR & "@ListID"
                            End If
                            If _tempSalesRep.TimeCreated <> "" Then
                                .AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                                sqlstatementL = sqlstatementL & ",TimeCreated"
                                sqlstatementR = sqlstatementR & ",@TimeCreated"
                            End If
                            If _tempSalesRep.TimeModified <> "" Then
                                .AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                                sqlstatementL = sqlstatementL & ",TimeModified"
                                sqlstatementR = sqlstatementR & ",@TimeModified"
                            End If
                            If _tempSalesRep.EditSequence <> "" Then
                                .AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                                sqlstatementL = sqlstatementL & ",EditSequence"
                                sqlstatementR = sqlstatementR & ",@EditSequence"
                            End If
                            If _tempSalesRep.Initial <> "" Then
                                .AddWithValue("@Initial", _tempSalesRep.Initial)
                                sqlstatementL = sqlstatementL & ",Initial"
                                sqlstatementR = sqlstatementR & ",@Initial"
                            End If
                            If _tempSalesRep.IsActive <> "" Then
                                .AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                                sqlstatementL = sqlstatementL & ",IsActive"
                                sqlstatementR = sqlstatementR & ",@IsActive"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                                .AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                                sqlstatementL = sqlstatementL & ",SalesRepEntityRef_ListID"
                                sqlstatementR = sqlstatementR & ",@SalesRepEntityRef_ListID"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                                .AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                                sqlstatementL = sqlstatementL & ",SalesRepEntityRef_FullName"
                                sqlstatementR = sqlstatementR & ",@SalesRepEntityRef_FullName"
                            End If
                            If _tempSalesRep.UserData <> "" Then
                                .AddWithValue("@UserData", _tempSalesRep.UserData)
                                sqlstatementL = sqlstatementL & ",UserData"
                                sqlstatementR = sqlstatementR & ",@UserData"
                            End If


                            '----------------------------Finalize building the sqlQuery statement
                            sqlstatement0 = sqlstatement0 & sqlstatementL & " ) VALUES ( " & sqlstatementR & " )"

                        End With
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlstatement0
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' commandAccess is declared outside this method. The failed command is disposed
                ' here before the next record reuses the variable.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _tempSalesRep.ListID & ". " & sqlstatement0 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
    Private Sub SQLServerPopulate()
        ' Same update-or-insert logic as AccessPopulate, run through SqlClient on oConnSQL. Here
        ' the @ names bind parameters by name.
        Dim sqlstatement As String = ""
        Dim sqlstatement0 As String = ""
        Dim sqlstatementL As String = ""
        Dim sqlstatementR As String = ""
        Dim numrecords As Object = 0

        For Each _tempSalesRep As SalesRep In salesRepList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sqlstatement0 = ""

                RaiseEvent StatusEvent("Sending to database: SalesRep")

                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    sqlstatement = "SELECT COUNT(*) FROM salesrep WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(sqlstatement, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", _tempSalesRep.ListID)
                    numrecords = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                If numrecords > 0 Then
                    'Update SQL records on SQL Server database
                    sqlstatement0 = "UPDATE salesrep Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        With .Parameters
                            .Clear()
                            If _tempSalesRep.TimeCreated <> "" Then
                                ' TimeCreated and TimeModified are parsed from QuickBooks text
                                ' into DateTime, and IsActive into Boolean, before binding. A
                                ' value that fails to parse throws, and the catch skips that
                                ' record.
                                .AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                                sqlstatement0 = sqlstatement0 & "TimeCreated=@TimeCreated"
                            End If
                            If _tempSalesRep.TimeModified <> "" Then
                                .AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                                sqlstatement0 = sqlstatement0 & ",TimeModified=@TimeModified"
                            End If
                            If _tempSalesRep.EditSequence <> "" Then
                                .AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                                sqlstatement0 = sqlstatement0 & ",EditSequence=@EditSequence"
                            End If
                            If _tempSalesRep.Initial <> "" Then
                                .AddWithValue("@Initial", _tempSalesRep.Initial)
                                sqlstatement0 = sqlstatement0 & ",Initial=@Initial"
                            End If
                            If _tempSalesRep.IsActive <> "" Then
                                .AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                                sqlstatement0 = sqlstatement0 & ",IsActive=@IsActive"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                                .AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                                sqlstatement0 = sqlstatement0 & ",SalesRepEntityRef_ListID=@SalesRepEntityRef_ListID"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                                .AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                                sqlstatement0 = sqlstatement0 & ",SalesRepEntityRef_FullName=@SalesRepEntityRef_FullName"
                            End If

                            .AddWithValue("@LSData", "")
                            sqlstatement0 = sqlstatement0 & ",LSData=@LSData"

                            If _tempSalesRep.UserData <> "" Then
                                .AddWithValue("@UserData", _tempSalesRep.UserData)
                                sqlstatement0 = sqlstatement0 & ",UserData=@UserData"
                            End If

                            '----------------------------Finalize building the sqlQuery statement
                            .AddWithValue("@ListID", If(_tempSalesRep.ListID, ""))
                            sqlstatement0 = sqlstatement0 & " WHERE ListID=@ListID"
                            sqlstatement0 = sqlstatement0.Replace("UPDATE salesrep Set ,", "UPDATE salesrep Set ")

                        End With
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstatement0
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'insert records on SQL Server 
                    sqlstatementL = ""
                    sqlstatementR = ""
                    sqlstatement0 = "INSERT INTO salesrep ( "
                    commandSQL = New SqlCommand()

                    With commandSQL
                        With .Parameters
                            .Clear()
                            If _tempSalesRep.ListID <> "" Then
                                .AddWithValue("@ListID", _tempSalesRep.ListID)
                                sqlstatementL = sqlstatementL & "ListID"
                                sqlstatementR = sqlstatementR & "@ListID"
                            End If
                            If _tempSalesRep.TimeCreated <> "" Then
                                .AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                                sqlstatementL = sqlstatementL & ",TimeCreated"
                                sqlstatementR = sqlstatementR & ",@TimeCreated"
                            End If
                            If _tempSalesRep.TimeModified <> "" Then
                                .AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                                sqlstatementL = sqlstatementL & ",TimeModified"
                                sqlstatementR = sqlstatementR & ",@TimeModified"
                            End If
                            If _tempSalesRep.EditSequence <> "" Then
                                .AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                                sqlstatementL = sqlstatementL & ",EditSequence"
                                sqlstatementR = sqlstatementR & ",@EditSequence"
                            End If
                            If _tempSalesRep.Initial <> "" Then
                                .AddWithValue("@Initial", _tempSalesRep.Initial)
                                sqlstatementL = sqlstatementL & ",Initial"
                                sqlstatementR = sqlstatementR & ",@Initial"
                            End If
                            If _tempSalesRep.IsActive <> "" Then
                                .AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                                sqlstatementL = sqlstatementL & ",IsActive"
                                sqlstatementR = sqlstatementR & ",@IsActive"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                                .AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                                sqlstatementL = sqlstatementL & ",SalesRepEntityRef_ListID"
                                sqlstatementR = sqlstatementR & ",@SalesRepEntityRef_ListID"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                                .AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                                sqlstatementL = sqlstatementL & ",SalesRepEntityRef_FullName"
                                sqlstatementR = sqlstatementR & ",@SalesRepEntityRef_FullName"
                            End If
                            If _tempSalesRep.UserData <> "" Then
                                .AddWithValue("@UserData", _tempSalesRep.UserData)
                                sqlstatementL = sqlstatementL & ",UserData"
                                sqlstatementR = sqlstatementR & ",@UserData"
                            End If


                            '----------------------------Finalize building the sqlQuery statement
                            sqlstatement0 = sqlstatement0 & sqlstatementL & " ) VALUES ( " & sqlstatementR & " )"

                        End With
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstatement0
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _tempSalesRep.ListID & ". " & sqlstatement0 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
    Private Sub MySQLServerPopulate()
        ' Same update-or-insert logic again, run through the MySQL connector on oConnMySQL with @
        ' parameters.
        Dim sqlstatement As String = ""
        Dim sqlstatement0 As String = ""
        Dim sqlstatementL As String = ""
        Dim sqlstatementR As String = ""
        Dim numrecords As Object = 0

        For Each _tempSalesRep As SalesRep In salesRepList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sqlstatement0 = ""

                RaiseEvent StatusEvent("Sending to database: SalesRep")

                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    sqlstatement = "SELECT COUNT(*) FROM salesrep WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(sqlstatement, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", _tempSalesRep.ListID)
                    numrecords = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If

                If numrecords > 0 Then
                    'Update records on the MySQL database
                    sqlstatement0 = "UPDATE salesrep Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        With .Parameters
                            .Clear()
                            If _tempSalesRep.TimeCreated <> "" Then
                                .AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                                sqlstatement0 = sqlstatement0 & "TimeCreated=@TimeCreated"
                            End If
                            If _tempSalesRep.TimeModified <> "" Then
                                .AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                                sqlstatement0 = sqlstatement0 & ",TimeModified=@TimeModified"
                            End If
                            If _tempSalesRep.EditSequence <> "" Then
                                .AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                                sqlstatement0 = sqlstatement0 & ",EditSequence=@EditSequence"
                            End If
                            If _tempSalesRep.Initial <> "" Then
                                .AddWithValue("@Initial", _tempSalesRep.Initial)
                                sqlstatement0 = sqlstatement0 & ",Initial=@Initial"
                            End If
                            If _tempSalesRep.IsActive <> "" Then
                                .AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                                sqlstatement0 = sqlstatement0 & ",IsActive=@IsActive"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                                .AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                                sqlstatement0 = sqlstatement0 & ",SalesRepEntityRef_ListID=@SalesRepEntityRef_ListID"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                                .AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                                sqlstatement0 = sqlstatement0 & ",SalesRepEntityRef_FullName=@SalesRepEntityRef_FullName"
                            End If

                            .AddWithValue("@LSData", "")
                            sqlstatement0 = sqlstatement0 & ",LSData=@LSData"

                            If _tempSalesRep.UserData <> "" Then
                                .AddWithValue("@UserData", _tempSalesRep.UserData)
                                sqlstatement0 = sqlstatement0 & ",UserData=@UserData"
                            End If

                            '----------------------------Finalize building the sqlQuery statement
                            .AddWithValue("@ListID", If(_tempSalesRep.ListID, ""))
                            sqlstatement0 = sqlstatement0 & " WHERE ListID=@ListID"
                            sqlstatement0 = sqlstatement0.Replace("UPDATE salesrep Set ,", "UPDATE salesrep Set ")

                        End With
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstatement0
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'insert records on the MySQL database
                    sqlstatementL = ""
                    sqlstatementR = ""
                    sqlstatement0 = "INSERT INTO salesrep ( "
                    commandMySQL = New MySqlCommand()

                    With commandMySQL
                        With .Parameters
                            .Clear()
                            If _tempSalesRep.ListID <> "" Then
                                .AddWithValue("@ListID", _tempSalesRep.ListID)
                                sqlstatementL = sqlstatementL & "ListID"
                                sqlstatementR = sqlstatementR & "@ListID"
                            End If
                            If _tempSalesRep.TimeCreated <> "" Then
                                .AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                                sqlstatementL = sqlstatementL & ",TimeCreated"
                                sqlstatementR = sqlstatementR & ",@TimeCreated"
                            End If
                            If _tempSalesRep.TimeModified <> "" Then
                                .AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                                sqlstatementL = sqlstatementL & ",TimeModified"
                                sqlstatementR = sqlstatementR & ",@TimeModified"
                            End If
                            If _tempSalesRep.EditSequence <> "" Then
                                .AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                                sqlstatementL = sqlstatementL & ",EditSequence"
                                sqlstatementR = sqlstatementR & ",@EditSequence"
                            End If
                            If _tempSalesRep.Initial <> "" Then
                                .AddWithValue("@Initial", _tempSalesRep.Initial)
                                sqlstatementL = sqlstatementL & ",Initial"
                                sqlstatementR = sqlstatementR & ",@Initial"
                            End If
                            If _tempSalesRep.IsActive <> "" Then
                                .AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                                sqlstatementL = sqlstatementL & ",IsActive"
                                sqlstatementR = sqlstatementR & ",@IsActive"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                                .AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                                sqlstatementL = sqlstatementL & ",SalesRepEntityRef_ListID"
                                sqlstatementR = sqlstatementR & ",@SalesRepEntityRef_ListID"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                                .AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                                sqlstatementL = sqlstatementL & ",SalesRepEntityRef_FullName"
                                sqlstatementR = sqlstatementR & ",@SalesRepEntityRef_FullName"
                            End If
                            If _tempSalesRep.UserData <> "" Then
                                .AddWithValue("@UserData", _tempSalesRep.UserData)
                                sqlstatementL = sqlstatementL & ",UserData"
                                sqlstatementR = sqlstatementR & ",@UserData"
                            End If


                            '----------------------------Finalize building the sqlQuery statement
                            sqlstatement0 = sqlstatement0 & sqlstatementL & " ) VALUES ( " & sqlstatementR & " )"

                        End With
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstatement0
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _tempSalesRep.ListID & ". " & sqlstatement0 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
    Private Sub OraclePopulate()
        ' Same logic run through the Oracle managed provider, with :name placeholders and
        ' OracleParameter objects. This writer puts the Initial value in a column named Initials.
        ' It binds IsActive as its text, where the other writers convert it to Boolean.
        Dim sqlstatement As String = ""
        Dim sqlstatement0 As String = ""
        Dim sqlstatementL As String = ""
        Dim sqlstatementR As String = ""
        Dim numrecords As Object = 0

        For Each _tempSalesRep As SalesRep In salesRepList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sqlstatement0 = ""

                RaiseEvent StatusEvent("Sending to database: SalesRep")

                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    sqlstatement = "SELECT COUNT(*) FROM salesrep WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(sqlstatement, oConnOracle)
                    ' By default OracleCommand binds parameters by position. Parameters here are
                    ' added in the same order their placeholders appear in the text, so position
                    ' and name agree.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", _tempSalesRep.ListID))
                    numrecords = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                If numrecords > 0 Then
                    'Update records on the Oracle database
                    sqlstatement0 = "UPDATE salesrep Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        With .Parameters
                            .Clear()
                            If _tempSalesRep.TimeCreated <> "" Then
                                .Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated)))
                                sqlstatement0 = sqlstatement0 & "TimeCreated=:TimeCreated"
                            End If
                            If _tempSalesRep.TimeModified <> "" Then
                                .Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified)))
                                sqlstatement0 = sqlstatement0 & ",TimeModified=:TimeModified"
                            End If
                            If _tempSalesRep.EditSequence <> "" Then
                                .Add(New OracleParameter("EditSequence", _tempSalesRep.EditSequence))
                                sqlstatement0 = sqlstatement0 & ",EditSequence=:EditSequence"
                            End If
                            If _tempSalesRep.Initial <> "" Then
                                .Add(New OracleParameter("Initials", _tempSalesRep.Initial))
                                sqlstatement0 = sqlstatement0 & ",Initials=:Initials"
                            End If
                            If _tempSalesRep.IsActive <> "" Then
                                ' IsActive is bound as the string taken from the reply, not
                                ' converted, so the column receives that text.
                                .Add(New OracleParameter("IsActive", _tempSalesRep.IsActive))
                                sqlstatement0 = sqlstatement0 & ",IsActive=:IsActive"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                                .Add(New OracleParameter("SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID))
                                sqlstatement0 = sqlstatement0 & ",SalesRepEntityRef_ListID=:SalesRepEntityRef_ListID"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                                .Add(New OracleParameter("SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName))
                                sqlstatement0 = sqlstatement0 & ",SalesRepEntityRef_FullName=:SalesRepEntityRef_FullName"
                            End If

                            .Add(New OracleParameter("LSData", ""))
                            sqlstatement0 = sqlstatement0 & ",LSData=:LSData"

                            If _tempSalesRep.UserData <> "" Then
                                .Add(New OracleParameter("UserData", _tempSalesRep.UserData))
                                sqlstatement0 = sqlstatement0 & ",UserData=:UserData"
                            End If

                            '----------------------------Finalize building the sqlQuery statement
                            .Add(New OracleParameter("ListID", If(_tempSalesRep.ListID, "")))
                            sqlstatement0 = sqlstatement0 & " WHERE ListID=:ListID"
                            sqlstatement0 = sqlstatement0.Replace("UPDATE salesrep Set ,", "UPDATE salesrep Set ")

                        End With
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlstatement0
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'insert records on the Oracle database
                    sqlstatementL = ""
                    sqlstatementR = ""
                    sqlstatement0 = "INSERT INTO salesrep ( "
                    commandOracle = New OracleCommand()

                    With commandOracle
                        With .Parameters
                            .Clear()
                            If _tempSalesRep.ListID <> "" Then
                                .Add(New OracleParameter("ListID", _tempSalesRep.ListID))
                                sqlstatementL = sqlstatementL & "ListID"
                                sqlstatementR = sqlstatementR & ":ListID"
                            End If
                            If _tempSalesRep.TimeCreated <> "" Then
                                .Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated)))
                                sqlstatementL = sqlstatementL & ",TimeCreated"
                                sqlstatementR = sqlstatementR & ",:TimeCreated"
                            End If
                            If _tempSalesRep.TimeModified <> "" Then
                                .Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified)))
                                sqlstatementL = sqlstatementL & ",TimeModified"
                                sqlstatementR = sqlstatementR & ",:TimeModified"
                            End If
                            If _tempSalesRep.EditSequence <> "" Then
                                .Add(New OracleParameter("EditSequence", _tempSalesRep.EditSequence))
                                sqlstatementL = sqlstatementL & ",EditSequence"
                                sqlstatementR = sqlstatementR & ",:EditSequence"
                            End If
                            If _tempSalesRep.Initial <> "" Then
                                .Add(New OracleParameter("Initials", _tempSalesRep.Initial))
                                sqlstatementL = sqlstatementL & ",Initials"
                                sqlstatementR = sqlstatementR & ",:Initials"
                            End If
                            If _tempSalesRep.IsActive <> "" Then
                                .Add(New OracleParameter("IsActive", _tempSalesRep.IsActive))
                                sqlstatementL = sqlstatementL & ",IsActive"
                                sqlstatementR = sqlstatementR & ",:IsActive"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                                .Add(New OracleParameter("SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID))
                                sqlstatementL = sqlstatementL & ",SalesRepEntityRef_ListID"
                                sqlstatementR = sqlstatementR & ",:SalesRepEntityRef_ListID"
                            End If
                            If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                                .Add(New OracleParameter("SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName))
                                sqlstatementL = sqlstatementL & ",SalesRepEntityRef_FullName"
                                sqlstatementR = sqlstatementR & ",:SalesRepEntityRef_FullName"
                            End If
                            If _tempSalesRep.UserData <> "" Then
                                .Add(New OracleParameter("UserData", _tempSalesRep.UserData))
                                sqlstatementL = sqlstatementL & ",UserData"
                                sqlstatementR = sqlstatementR & ",:UserData"
                            End If


                            '----------------------------Finalize building the sqlQuery statement
                            sqlstatement0 = sqlstatement0 & sqlstatementL & " ) VALUES ( " & sqlstatementR & " )"

                        End With
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlstatement0
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _tempSalesRep.ListID & ". " & sqlstatement0 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

    '************************************************************************
    'SalesRep Table Walk Routines.
    '----We don't populate the object here. We just walk the XML file and send the result to the WalkSalesRepRet to walk records and populate object.
    '************************************************************************
    Private Sub WalkSalesRepQueryRs(ByVal _SalesRepList As List(Of SalesRep), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        ' Parses one QuickBooks reply and appends a SalesRep for each SalesRepRet to the list
        ' given, which belongs to the caller. Parse errors are logged and not rethrown, so a bad
        ' reply produces a short or empty list.
        Try
            glog.LogEntry(gInfo, "Parsing  salesrep  Response.", gMyName, False)
            'Create xml nodes
            Dim xmlDoc As New XmlDocument()

            'Load response xml data
            If _Response <> "" Then
                ' The reply is _Response when one is given, otherwise gResponse. The node searched
                ' for is SalesRepAddRs when _AddRs is set, else SalesRepModRs when _ModRs is set,
                ' else SalesRepQueryRs.
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            Dim nodeList As XmlNodeList
            If _AddRs = True Then
                nodeList = xmlDoc.GetElementsByTagName("SalesRepAddRs")
            ElseIf _ModRs = True Then
                nodeList = xmlDoc.GetElementsByTagName("SalesRepModRs")
            Else
                nodeList = xmlDoc.GetElementsByTagName("SalesRepQueryRs")
            End If

            ' With no matching response node nothing is appended. Otherwise only the first match
            ' is kept, in the global gResponseNode.
            If nodeList.Count > 0 Then

                'Response node for getting status
                gResponseNode = nodeList.Item(0)

                'Check if return status is 0 or not
                If (Convert.ToInt32(gStatusCode) >= 0) Then

                    ' The status test uses the global gStatusCode from the last status parse, not
                    ' an attribute of this node. Code "0" passes, and a non-numeric code throws
                    ' into the catch. The XPath //SalesRepRet starts at the document root, so it
                    ' gathers every SalesRepRet in the reply, not only those under the first
                    ' response node.
                    Dim salesRepQueryNodeList As XmlNodeList = gResponseNode.SelectNodes("//SalesRepRet")

                    'Walk
                    For i As Integer = 0 To salesRepQueryNodeList.Count - 1
                        Dim salesRepNode As XmlNode = salesRepQueryNodeList.Item(i)
                        WalkSalesRepRet(salesRepNode, _SalesRepList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing  SalesRep  Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkSalesRepQueryRs", ex.Message, "", Nothing)
        End Try

    End Sub
    Private Sub WalkSalesRepRet(ByVal SalesRepRet As XmlNode, ByVal _SalesRepList As List(Of SalesRep))
        ' Copies the fields of one SalesRepRet node into a new SalesRep and appends it. Each child
        ' is read only when present, so a missing element leaves that property at its default. The
        ' entity ListID and FullName are read only from inside SalesRepEntityRef. UserData and
        ' Operation are never read from the reply.
        Dim ListID As String 'Type="IDTYPE" Length="36"  ****Unique Identifier (size length not specified in XSD but suspect it is 36, like @ListID
        Dim TimeCreated As String             'Type="DATETIMETYPE"                                                                                         'Date and time this record was created.
        Dim TimeModified As String            'Type="DATETIMETYPE"                                                                                         'Date and time this record was modified.
        Dim EditSequence As String            'Type="STRTYPE" Length="16"  ****String that uniquely identifies this version of this record.
        Dim Initial As String                 'Type="STRTYPE" Length="5"
        Dim IsActive As String                'Type="BOOLTYPE"                                                                                             'Whether the salesRepresentative is active in QuickBooks. 
        Dim SalesRepEntityRef_ListID As String
        Dim SalesRepEntityRef_FullName As String

        Try
            If SalesRepRet Is Nothing Then
                Exit Sub
            End If

            Dim tempSalesRep As New SalesRep
            With tempSalesRep
                'Populate SalesRep values
                'ListID
                If SalesRepRet.SelectSingleNode("./ListID") Is Nothing = False Then
                    ListID = SalesRepRet.SelectSingleNode("./ListID").InnerText
                    .ListID = ListID
                End If
                'TimeCreated
                If SalesRepRet.SelectSingleNode("./TimeCreated") Is Nothing = False Then
                    TimeCreated = SalesRepRet.SelectSingleNode("./TimeCreated").InnerText
                    .TimeCreated = TimeCreated
                End If
                'TimeModified
                If SalesRepRet.SelectSingleNode("./TimeModified") Is Nothing = False Then
                    TimeModified = SalesRepRet.SelectSingleNode("./TimeModified").InnerText
                    .TimeModified = TimeModified
                End If
                'EditSequence
                If SalesRepRet.SelectSingleNode("./EditSequence") Is Nothing = False Then
                    EditSequence = SalesRepRet.SelectSingleNode("./EditSequence").InnerText
                    .EditSequence = EditSequence
                End If
                'Initial
                If SalesRepRet.SelectSingleNode("./Initial") Is Nothing = False Then
                    Initial = SalesRepRet.SelectSingleNode("./Initial").InnerText
                    .Initial = Initial
                End If
                'IsActive
                If SalesRepRet.SelectSingleNode("./IsActive") Is Nothing = False Then
                    IsActive = SalesRepRet.SelectSingleNode("./IsActive").InnerText
                    .IsActive = IsActive
                End If
                'SalesRepEntityRef
                If SalesRepRet.SelectSingleNode("./SalesRepEntityRef") Is Nothing = False Then
                    If SalesRepRet.SelectSingleNode("./SalesRepEntityRef/ListID") Is Nothing = False Then
                        SalesRepEntityRef_ListID = SalesRepRet.SelectSingleNode("./SalesRepEntityRef/ListID").InnerText
                        .SalesRepEntityRef_ListID = SalesRepEntityRef_ListID
                    End If
                    If SalesRepRet.SelectSingleNode("./SalesRepEntityRef/FullName") Is Nothing = False Then
                        SalesRepEntityRef_FullName = SalesRepRet.SelectSingleNode("./SalesRepEntityRef/FullName").InnerText
                        .SalesRepEntityRef_FullName = SalesRepEntityRef_FullName
                    End If
                End If
            End With

            'Add SalesRep to the list
            _SalesRepList.Add(tempSalesRep)

            Return

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkSalesRepRet", ex.Message, "", Nothing)
            Return
        End Try
    End Sub

End Class
