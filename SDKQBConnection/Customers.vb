' Reads customer records from QuickBooks and returns them as lists of Customer, using shared
' global request and response state. Most query methods check gConnected and gCancel, build a
' CustomerQueryRq in a fresh XMLBLDR held in gXmlBuilder, and send it, which leaves the raw reply
' in gResponse. GetCustomersNamesFromQB sends its request through SendRequestToQB_WithTag instead.
' After sending, GetAttributes runs on the reply, and a status code of "0" leads
' WalkCustomerQueryRs to fill customerList. Failures are reported through both the ByRef errorMsg
' and ErrorEvent, and return an empty list, or -1 for the count. All methods share customerList
' and the g-prefixed globals, so only one query may run at a time.
Imports System.ComponentModel
Imports System.ComponentModel.DescriptionAttribute
Imports System.Type
Imports System.Object
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports Oracle.ManagedDataAccess.Client
Imports QuickBookHelper
Imports Microsoft.VisualBasic.CompilerServices
Imports AccessControl
Partial Public Class Customers
    ''' <summary>
    ''' Each query assigns a new list here before filling it, so a list returned by an earlier call
    ''' is not changed by a later one.
    ''' </summary>
    Public customerList As New List(Of Customer)
    Public customerListToUpd As New List(Of Customer)
    ''' <summary>
    ''' Copied from gStatusCode only when the reply status is "0", so after a failed query it still
    ''' holds the last successful code.
    ''' </summary>
    Public StatusCode As String = ""
    Public Const TableNameQB As String = "Customer"
    Public Const TableNameDB As String = "customer"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Customer
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = False
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    ''' <summary>
    ''' ClearErrorList replaces this list instead of emptying it, so a reference obtained earlier
    ''' through GetErrorList keeps its old entries.
    ''' </summary>
    Private errorList As New List(Of ErrorClass)
    Private mRecordCount As Integer = 0


    Private mResponseQueue As New Queue(Of String)
    Private mCustomerParsedQueue As New Queue(Of List(Of Customer))
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False
    Public Sub ClearErrorList()
        errorList = New List(Of ErrorClass)
    End Sub
    ''' <summary>
    ''' Returns the field itself rather than a copy, so changes made by the caller show up here
    ''' until ClearErrorList swaps in a new list.
    ''' </summary>
    Public ReadOnly Property [GetErrorList] As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property
    ''' <summary>
    ''' Limits the reply to the Name and Sublevel elements through IncludeRetElement. This method
    ''' does not check gConnected, so a missing connection shows up only as an empty gResponse.
    ''' </summary>
    Public Function GetCustomersNamesFromQB(Optional ByRef errorMsg As String = "") As List(Of Customer)
        Dim elementList As New List(Of String)
        Try
            customerList = New List(Of Customer)
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is checked both before and after the request is sent, and either check
            ' returns whatever customerList holds at that point.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return customerList
            End If
            'get data from QB
            elementList.Add("Name")
            elementList.Add("Sublevel")
            SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", elementList)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return customerList
            ' An empty reply means the send itself failed, so the error text comes from gError and
            ' gStatusMessage and no status check follows.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Customer)
            End If
            ' Only a status code of "0" counts as success. Any other code, including a warning,
            ' falls through to the error return with an empty list.
            GetAttributes(Customers.TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The empty string and the two False arguments are passed the same way by every
                ' query in this file.
                WalkCustomerQueryRs(customerList, "", False, False)
                Return customerList
            End If
            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
            Return New List(Of Customer)
        Catch ex As Exception
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Customer)
        End Try
    End Function
    ''' <summary>
    ''' Returns -1 when there is no connection, the user cancels, the reply is empty, an exception
    ''' occurs, or the count cannot be parsed, so callers must treat a negative value as failure.
    ''' </summary>
    Public Function GetCustomerRecordCount(Optional ByRef errorMsg As String = "") As Integer
        Try
            Dim ElementList As List(Of String)

            If Not gConnected Then errorMsg = "No QuickBooks connection was found" : RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found") : Return -1

            customerList = New List(Of Customer)
            ElementList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return -1

            'get data from QB

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                ' The extra arguments make this a metadata-only query, so the reply reports a
                ' record count instead of customer records.
                .OpenAggregateOnly("CustomerQueryRq", "MetaDataOnly", "Start")
                ' Int32.MaxValue keeps the count from being capped by MaxReturned.
                .CreateElement("MaxReturned", Int32.MaxValue)
                .EndAggregate("CustomerQueryRq")

                gResponse = gXmlBuilder.NewSendRequest
            End With
            ' The builder is replaced after sending so the next request starts from a fresh one
            ' instead of reusing this request's content.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return -1
            If gResponse = "" Then errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage : RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage) : Return -1
            GetRecordCountAttributes(Customers.TableNameQB)
            ' TryParse also stores the count in the global gtotalRecord. For a gRetCount of "42",
            ' gtotalRecord becomes 42 and 42 is returned. For an empty string, gtotalRecord
            ' becomes 0 and -1 is returned.
            If Int32.TryParse(gRetCount, gtotalRecord) Then
                Return Int32.Parse(gRetCount)
            Else
                Return -1
            End If
        Catch ex As Exception
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Omitted or default arguments add no filter element: a MaxReturned of zero
    ''' or less, a None operator, or an empty Balance. ActiveStatus is always sent.
    ''' </summary>
    Public Function GetAllCustomer(Optional ActiveStatus As Enumerations.qbActiveStatus = Enumerations.qbActiveStatus.All,
                                   Optional ByVal MaxReturned As Integer = 0,
                                   Optional ByVal BalanceFilter As Enumerations.qbOperator = Enumerations.qbOperator.None,
                                   Optional ByVal Balance As String = "",
                                   Optional ByRef errorMsg As String = "") As List(Of Customer)
        Try
            Dim ElementList As List(Of String)

            If Not gConnected Then errorMsg = "No QuickBooks connection was found" : RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found") : Return New List(Of Customer)

            customerList = New List(Of Customer)
            ElementList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Customer)

            'get data from QB

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("CustomerQueryRq")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                ' ActiveStatus is converted to its XML tag by looking up its code in the
                ' qbActiveStatus enum table.
                .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
                ' CBool converts the enum's numeric value, so the balance filter is added only
                ' when BalanceFilter is nonzero and Balance is non-empty. Because And does not
                ' short-circuit, both sides are evaluated.
                If CBool(BalanceFilter) And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter")
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbOperator).GetEnumXMLtagByCode(BalanceFilter))
                    ' Decimal.Parse uses the current culture. A non-numeric Balance such as "abc"
                    ' throws here, and the Catch block returns an empty list with the exception
                    ' message.
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("CustomerQueryRq")

                ' NewSendRequest returns the raw reply. An empty string is the failure signal
                ' checked below.
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Customer)
            If gResponse = "" Then errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage : RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage) : Return New List(Of Customer)
            GetAttributes(Customers.TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkCustomerQueryRs(customerList, "", False, False)
                Return customerList
            End If
            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
            Return New List(Of Customer)
        Catch ex As Exception
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Customer)
        End Try
    End Function
    'Returns a list of [ParamType] object
    Public Function GetCustomerByListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Customer)
        Try
            Dim ElementList As List(Of String)

            If Not gConnected Then errorMsg = "No QuickBooks connection was found" : RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found") : Return New List(Of Customer)

            customerList = New List(Of Customer)
            ElementList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Customer)

            'get data from QB

            Dim thisListIDs As New List(Of String)
            ' When ListIDs is passed, ListID is appended to a copy of it, so the caller's list
            ' is not changed.
            If Not IsNothing(ListIDs) Then thisListIDs = New List(Of String)(ListIDs)
            ' ListID is appended after the entries of ListIDs. For ListIDs {"A","B"} and ListID
            ' "C", the request carries A, B, C in that order, and duplicates are not removed. If
            ' both are Nothing, no ListID element is written and the request is not narrowed by
            ' ID.
            If Not IsNothing(ListID) Then thisListIDs.Add(ListID)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("CustomerQueryRq")
                For Each listID1 As String In thisListIDs
                    .CreateElement("ListID", listID1)
                Next
                ' MaxReturned is written after the ListID elements and only when it is positive.
                ' Zero or a negative value leaves the reply uncapped.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .EndAggregate("CustomerQueryRq")

                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Customer)
            If gResponse = "" Then errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage : RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage) : Return New List(Of Customer)
            GetAttributes(Customers.TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The same success path as the other queries: customerList is filled from
                ' gResponse and returned directly.
                WalkCustomerQueryRs(customerList, "", False, False)
                Return customerList
            End If
            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
            Return New List(Of Customer)
        Catch ex As Exception
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Customer)
        End Try
    End Function
    'Returns a list of [ParamType] object
    Public Function GetCustomerByFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Customer)
        Try
            Dim ElementList As List(Of String)

            If Not gConnected Then errorMsg = "No QuickBooks connection was found" : RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found") : Return New List(Of Customer)

            customerList = New List(Of Customer)
            ElementList = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Customer)

            'get data from QB

            Dim thisFullnames As New List(Of String)
            ' When FullNames is passed, FullName is appended to a copy of it, so the caller's
            ' list is not changed.
            If Not IsNothing(FullNames) Then thisFullnames = New List(Of String)(FullNames)
            ' FullName is appended after the entries of FullNames. For FullNames {"X"} and
            ' FullName "Y", two FullName elements are sent, X then Y. If both are Nothing, no
            ' FullName element is written at all.
            If Not IsNothing(FullName) Then thisFullnames.Add(FullName)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("CustomerQueryRq")
                For Each FullName1 As String In thisFullnames
                    .CreateElement("FullName", FullName1)
                Next
                ' As in the ListID query, MaxReturned follows the name elements and is left out
                ' when it is zero or less.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .EndAggregate("CustomerQueryRq")

                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return New List(Of Customer)
            ' An empty reply is reported with the current gError and gStatusMessage, and the
            ' previous StatusCode is left unchanged.
            If gResponse = "" Then errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage : RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage) : Return New List(Of Customer)
            GetAttributes(Customers.TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkCustomerQueryRs(customerList, "", False, False)
                Return customerList
            End If
            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent("Customer table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
            Return New List(Of Customer)
        Catch ex As Exception
            ' Any exception, including one thrown while building or sending the request, returns
            ' an empty list. gXmlBuilder may then still hold the partly built request until the
            ' next query replaces it.
            errorMsg = "Customer table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Customer)
        End Try
    End Function


End Class
