' Queries employee records over the shared SDK connection and returns them as lists of Employee.
' Each query method follows the same path, with extra argument checks in some: it checks
' gConnected, resets employeeList and raises StatusEvent. It then checks gCancel, sends a request
' and checks gCancel again, rejects an empty gResponse, calls GetAttributes and tests gStatusCode,
' and on "0" lets WalkEmployeeQueryRs fill employeeList. Requests and results pass through
' module-level globals such as gXmlBuilder, gResponse and gStatusCode, so overlapping calls would
' share them. No exception reaches the caller: failures return a new empty list, set errorMsg and
' raise ErrorEvent.
Imports SDKDatabase.Module_Database
Imports Enumerations

Partial Public Class Employees

#Region "Declarations" '=========================================================

    'Public Vars
    Public employeeList As New List(Of Employee)
    ''' <summary>
    ''' Not read or written by any method in this file.
    ''' </summary>
    Public employeeListToUpd As New List(Of Employee)

    ''' <summary>
    ''' These three are copied from the global status only when a query succeeds, so after a failed
    ''' query they still hold the previous successful query's values.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""

    'Constants
    Public Const EnumTableName As Enumerations.qbTableName = qbTableName.Employee
    Public Const InsertAllows = True
    Public Const UpdateAllows = True
    Public Const DeleteAllows = True

    Public Const FullPopulate = True

    'Event definitions
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    ''' <summary>
    ''' Raised when gCancel is found set at either check point (before or after the request is
    ''' sent); the method then returns a new empty list without touching the status fields.
    ''' </summary>
    Public Event CancelEvent As CancelEventEventHandler
    ''' <summary>
    ''' Carries the same failure as errorMsg, prefixed with the table name. For an exception, both
    ''' strings are identical.
    ''' </summary>
    Public Event ErrorEvent As ErrorEventEventHandler

    'Private
    Private errorList As New List(Of ErrorClass)
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in append mode.
    Private mRefreshing As Boolean = False

#End Region 'Declaration

    ''' <summary>
    ''' Assigns a new instance rather than clearing the old one, so a list already obtained through
    ''' GetErrorList keeps its entries.
    ''' </summary>
    Public Sub ClearErrorList()
        errorList = New List(Of ErrorClass)
    End Sub

    Public ReadOnly Property GetErrorList As List(Of ErrorClass)
        Get
            ' Returns the live list itself, not a copy, so later additions show up in a reference
            ' the caller already holds.
            Return errorList
        End Get
    End Property

#Region "Functions" '-------------------------------------------------------------

    ''' <summary>
    ''' Without an argument only active employees are returned; pass All for every employee.
    ''' </summary>
    Public Function GetAllEmployees(Optional ActiveStatus As qbActiveStatus = Enumerations.qbActiveStatus.ActiveOnly, Optional ByRef errorMsg As String = "") As List(Of Employee)
        ' The whole body sits in Try so that any exception becomes an empty result plus ErrorEvent
        ' rather than propagating.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Employee table: Error: No QuickBooks connection was found")
                Return New List(Of Employee)
            End If
            ' The reset comes after the connection check, so a missing connection leaves the
            ' previous results in employeeList untouched.
            employeeList = New List(Of Employee)

            Dim sendList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Employee)
            ' The enum code is turned into its XML tag text and sent as the single value of the
            ' ActiveStatus tag. Unlike GetEmployeesByFullNames, an All value is still written
            ' here.
            sendList.Add(gEnum.GetQBEnumByEnumType(EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
            SendRequestToQB_WithTag(TableNameQB, "ActiveStatus", sendList)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Employee)

            ' An empty response means the request produced nothing to parse, so gError and
            ' gStatusMessage are the only details available for the message.
            If (gResponse = "") Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Employee)
            End If

            ' gStatusCode is tested right after this call, so GetAttributes must run first for
            ' that test to see this response.
            GetAttributes(TableNameQB)

            If (gStatusCode = "0") Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' Fills the freshly reset employeeList in place; nothing else is added to it
                ' afterwards.
                WalkEmployeeQueryRs(employeeList, "", False, False)

                ' The field instance itself is returned, so the caller shares it with this object
                ' until the next query replaces the field with a new list.
                Return employeeList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Employee)
            End If
        Catch ex As Exception
            errorMsg = "Employee table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Employee table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Employee)
        End Try
    End Function

    ''' <summary>
    ''' Sends one EmployeeQueryRq whose filters are only the elements that apply. With FullName and
    ''' FullNames both Nothing, ActiveStatus All and MaxReturned 0, the request carries no filter at
    ''' all.
    ''' </summary>
    Public Function GetEmployeesByFullNames(FullName As String, Optional FullNames As List(Of String) = Nothing, Optional ActiveStatus As qbActiveStatus = Enumerations.qbActiveStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Employee)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Employee table: Error: No QuickBooks connection was found")
                Return New List(Of Employee)
            End If

            employeeList = New List(Of Employee)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Employee)

            Dim sendList As New List(Of String)

            ' sendList now holds a copy of the caller's FullNames list, so the FullName added below
            ' does not change the caller's list.
            If Not IsNothing(FullNames) Then sendList = New List(Of String)(FullNames)
            ' FullName goes after the list entries: FullNames {"A","B"} with FullName "C" yields
            ' three FullName elements in the order A, B, C.
            If Not IsNothing(FullName) Then sendList.Add(FullName)

            ' A new builder is created and cleared so no elements from an earlier request leak
            ' into this one.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("EmployeeQueryRq", "", "", "")
                For Each tmpVar As String In sendList
                    .CreateElement("FullName", tmpVar)
                Next
                ' All is sent by leaving out the ActiveStatus element, while GetAllEmployees
                ' always writes one.
                If ActiveStatus <> Enumerations.qbActiveStatus.All Then .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
                ' Zero or a negative value leaves the element out, leaving the number of results
                ' unlimited by this request.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                .EndAggregate("EmployeeQueryRq")
                gResponse = .NewSendRequest
            End With
            ' The global builder is replaced again after sending, so the next user of gXmlBuilder
            ' starts from an empty instance.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Employee)

            ' Checked after the cancel test, so a cancellation after sending discards the response
            ' without reporting an error.
            If (gResponse = "") Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Employee)
            End If

            GetAttributes(TableNameQB)

            If (gStatusCode = "0") Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkEmployeeQueryRs(employeeList, "", False, False)

                Return employeeList

            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Employee)
            End If
        Catch ex As Exception
            errorMsg = "Employee table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Employee table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Employee)
        End Try
    End Function

    ''' <summary>
    ''' Queries by last-modified time and sends both bounds every time.
    ''' </summary>
    Public Function GetEmployeesByDateRange(FromModifiedDate As DateTime, ToModifiedDate As DateTime, Optional ByRef errorMsg As String = "") As List(Of Employee)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Employee table: Error: No QuickBooks connection was found")
                Return New List(Of Employee)
            End If

            ' The range must be strictly increasing: equal From and To dates, e.g. both the same
            ' midnight, are rejected before any request is built.
            If (FromModifiedDate < ToModifiedDate) = False Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Employee table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Employee)
            End If

            employeeList = New List(Of Employee)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Employee)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("EmployeeQueryRq", "", "", "")
                ' Each date is first turned into text with ToString and then reformatted by
                ' QBFormatDate, so the value sent depends on how ToString renders it.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("EmployeeQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Employee)

            If (gResponse = "") Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Employee)
            End If

            GetAttributes(TableNameQB)

            If (gStatusCode = "0") Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkEmployeeQueryRs(employeeList, "", False, False)

                Return employeeList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Employee)
            End If
        Catch ex As Exception
            errorMsg = "Employee table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Employee table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Employee)
        End Try
    End Function

    ''' <summary>
    ''' Builds a NameFilter query and returns every match under the chosen criterion.
    ''' </summary>
    Public Function GetEmployeeByName(Name As String, MatchCriterion As Enumerations.qbMatchCriterion, Optional ByRef errorMsg As String = "") As List(Of Employee)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Employee table: Error: No QuickBooks connection was found")
                Return New List(Of Employee)
            End If

            employeeList = New List(Of Employee)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Employee)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("EmployeeQueryRq", "", "", "")
                .OpenAggregateOnly("NameFilter", "", "", "")
                ' MatchCriterion is written before Name inside NameFilter, and the enum code is
                ' mapped to its XML tag text the same way as ActiveStatus.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                ' Name is sent as given, with no check for empty or Nothing.
                .CreateElement("Name", Name)
                .EndAggregate("NameFilter")
                .EndAggregate("EmployeeQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Employee)

            If (gResponse = "") Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Employee)
            End If

            GetAttributes(TableNameQB)

            If (gStatusCode = "0") Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkEmployeeQueryRs(employeeList, "", False, False)

                Return employeeList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Employee)
            End If
        Catch ex As Exception
            errorMsg = "Employee table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Employee table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Employee)
        End Try
    End Function

    ''' <summary>
    ''' Builds a NameRangeFilter query where either end may be left open.
    ''' </summary>
    Public Function GetEmployeeByNameRange(FromName As String, ToName As String, Optional ByRef errorMsg As String = "") As List(Of Employee)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Employee table: Error: No QuickBooks connection was found")
                Return New List(Of Employee)
            End If

            employeeList = New List(Of Employee)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Employee)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("EmployeeQueryRq", "", "", "")
                .OpenAggregateOnly("NameRangeFilter", "", "", "")
                ' In VB a Nothing string compares equal to "", so Nothing and empty both omit the
                ' bound. If both are omitted, the NameRangeFilter aggregate is still opened and
                ' closed with nothing inside it.
                If FromName <> "" Then .CreateElement("FromName", FromName)
                If ToName <> "" Then .CreateElement("ToName", ToName)
                .EndAggregate("NameRangeFilter")
                .EndAggregate("EmployeeQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Employee)

            If (gResponse = "") Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Employee)
            End If

            GetAttributes(TableNameQB)

            If (gStatusCode = "0") Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' Same result handling as the other queries: the list is filled only after a "0"
                ' status, and the shared instance is returned.
                WalkEmployeeQueryRs(employeeList, "", False, False)

                Return employeeList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Employee)
            End If
        Catch ex As Exception
            errorMsg = "Employee table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Employee table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Employee)
        End Try
    End Function

#End Region 'Functions
End Class
