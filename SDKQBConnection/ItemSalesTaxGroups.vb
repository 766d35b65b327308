' Queries QuickBooks for item sales tax group records and hands them back as ItemSalesTaxGroup
' lists, or as a record count. Every query method takes the same path: check the global connection
' flag, check for cancellation, build an ItemSalesTaxGroupQueryRq with the shared gXmlBuilder,
' send it into gResponse, and check for cancellation again. It then treats an empty response as
' failure, reads the status through GetAttributes, and lets WalkItemSalesTaxGroupQueryRs fill
' itemSalesTaxGroupList. Failures are reported twice, through ErrorEvent and through the ByRef
' errorMsg, and the method returns -1 or a new empty list. Because the builder, response and
' status live in globals, calls must not overlap.
Imports SDKDatabase.Properties
Imports SDKQBConnection.Enumerations

Partial Public Class ItemSalesTaxGroups


    '=======================================================================
    'Public variables use to cast the object into an standard object
    '=======================================================================

    Public itemSalesTaxGroupList As New List(Of ItemSalesTaxGroup)
    Public itemSalesTaxGroupListToUpd As New List(Of ItemSalesTaxGroup)
    ''' <summary>
    ''' These three fields are copied from the global status only when a query succeeds, so after a
    ''' failure they still show the last successful status.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""

    ''' <summary>
    ''' Passed to GetAttributes and GetRecordCountAttributes so they read the response block for
    ''' this table.
    ''' </summary>
    Public Const TableNameQB As String = "ItemSalesTaxGroup"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    Public Const TableNameDB As String = "itemsalestaxgroup"
    Public Const EnumTableName As qbTableName = qbTableName.ItemSalesTaxGroup
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    '=======================================================================
    ' StatusEventHandler 
    '=======================================================================
    Public Event StatusEvent As StatusEventEventHandler

    '=======================================================================
    ' RecordEventHandler 
    '=======================================================================
    Public Event RecordEvent As RecordEventEventHandler
    Private mRecordCount As Integer = 0

    '=======================================================================
    ' CancelEvent 
    '=======================================================================
    Public Event CancelEvent As CancelEventEventHandler

    '=======================================================================
    ' ErrorEventHandler 
    '=======================================================================
    Public Event ErrorEvent As ErrorEventEventHandler

    '=======================================================================
    ' ErrosList
    '=======================================================================
    Private errorList As New List(Of ErrorClass)
    ''' <summary>
    ''' Assigns a new list instead of clearing the old one, so a list a caller got earlier from
    ''' GetErrorList keeps its entries.
    ''' </summary>
    Public Sub ClearErrorList()
        errorList = New List(Of ErrorClass)
    End Sub

    ''' <summary>
    ''' Returns the live list itself, not a copy, so entries a caller adds or removes change the
    ''' errors this instance holds.
    ''' </summary>
    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property

    '=======================================================================
    'Private variables
    '=======================================================================
    Private mResponseQueue As New Queue(Of String)
    Private mItemSalesTaxGroupParsedQueue As New Queue(Of List(Of ItemSalesTaxGroup))


    '=======================================================================
    'Public Functions Area
    '=======================================================================

    Public Function GetItemSalesTaxGroupRecordCount(Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer

        ' Returns -1 for every failure (no connection, cancel, empty response, unparsable count or
        ' exception), so callers can't tell the causes apart without errorMsg or ErrorEvent.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: No QuickBooks connection was found")
                Return -1
            End If

            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
            Dim stringList As New List(Of String)

            'QUERYING QUICKBOOKS'
            RaiseEvent StatusEvent("Querying QuickBooks")

            ' Cancellation is checked before the request is built, and again after it returns so a
            ' late cancel throws away the response.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1
            End If
            ' A fresh builder is created before building and again after sending, so the shared
            ' gXmlBuilder never carries one request's elements into the next caller's request.
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                ' The request opens with the MetaDataOnly and Start arguments and asks for
                ' MaxReturned of 2147483647 (Integer.MaxValue), so the answer is read as a count
                ' and not walked as records.
                .OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "MetaDataOnly", "Start", "")
                .CreateElement("MaxReturned", "2147483647")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemSalesTaxGroupQueryRq")
                gResponse = gXmlBuilder.NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1
            End If


            ' An empty response string is the only sign here that the send failed; the message is
            ' built from the globals gError and gStatusMessage.
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return -1
            End If

            ' GetRecordCountAttributes leaves the count as text in gRetCount.
            GetRecordCountAttributes(TableNameQB)
            ' TryParse also stores the value in the global gtotalRecord. For example, gRetCount
            ' "42" sets gtotalRecord to 42 and returns 42. Text that can't be parsed sets
            ' gtotalRecord to 0, and the method returns -1.
            If Integer.TryParse(gRetCount, gtotalRecord) = True Then
                Return Integer.Parse(gRetCount)
            End If
            Return -1

        Catch ex As Exception
            errorMsg = "ItemSalesTaxGroup table. " + "ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemSalesTaxGroup table. " + "ErrorExceptionMessage: " + ex.Message)
            Return -1
        End Try


    End Function

    ''' <summary>
    ''' Fetches all tax groups that match ActiveStatus. Unlike the count method, it also checks that
    ''' the status code is "0" before parsing.
    ''' </summary>
    Public Function GetAllItemSalesTaxGroup(Optional ByVal ActiveStatus As qbActiveStatus = qbActiveStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemSalesTaxGroup)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTaxGroup)
            End If
            ' Resets the public result list before anything can fail, so every early return leaves
            ' it empty.
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
            Dim stringList As New List(Of String)

            'QUERYING QUICKBOOKS'
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "", "", "")
                ' The default MaxReturned of 0 leaves out the element, so no limit is sent. A
                ' value of 50, for example, adds a MaxReturned element of 50.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                ' ActiveStatus goes for All too: left out, QuickBooks answers active records only.
                .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemSalesTaxGroupQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If


            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' GetAttributes fills gStatusCode, gStatusSeverity and gStatusMessage from the
            ' response for this table.
            GetAttributes(TableNameQB)
            ' Only status code "0" is accepted. Any other code, including a nonzero code on a
            ' non-empty response, is reported as an error and returns an empty list.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' Appends the parsed records into itemSalesTaxGroupList. The method then returns
                ' that same field, so the caller and this instance share one list.
                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)


                Return itemSalesTaxGroupList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If


        Catch ex As Exception
            errorMsg = "ItemSalesTaxGroup table. " + "ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemSalesTaxGroup table. " + "ErrorExceptionMessage: " + ex.Message)
            Return New List(Of ItemSalesTaxGroup)
        End Try

    End Function

    ''' <summary>
    ''' Fetches the tax groups whose ListID appears in ListIDs, following the same send and status
    ''' steps as GetAllItemSalesTaxGroup.
    ''' </summary>
    Public Function GetItemSalesTaxGroupByListIDs(ByVal ListIDs As List(Of String), Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemSalesTaxGroup)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTaxGroup)
            End If
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
            Dim stringList As New List(Of String)

            'QUERYING QUICKBOOKS'
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "", "", "")
                ' Each ID becomes its own ListID element in the order given. An empty list adds
                ' none, so the request goes out with no ListID filter at all.
                For Each listId In ListIDs
                    .CreateElement("ListID", listId)
                Next
                ' As in the other queries, MaxReturned is written only when it is greater than
                ' zero.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemSalesTaxGroupQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If


            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If

            GetAttributes(TableNameQB)
            ' On success the status is copied and the records are walked into the shared list, the
            ' same as in the unfiltered query.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)


                Return itemSalesTaxGroupList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If


        Catch ex As Exception
            errorMsg = "ItemSalesTaxGroup table. " + "ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemSalesTaxGroup table. " + "ErrorExceptionMessage: " + ex.Message)
            Return New List(Of ItemSalesTaxGroup)
        End Try

    End Function

    ''' <summary>
    ''' Fetches the tax groups by FullName, following the same steps as the ListID query; only the
    ''' filter elements differ.
    ''' </summary>
    Public Function GetItemSalesTaxGroupByFullNames(ByVal FullNames As List(Of String), Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemSalesTaxGroup)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTaxGroup)
            End If
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
            Dim stringList As New List(Of String)

            'QUERYING QUICKBOOKS'
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "", "", "")
                ' Each name becomes one FullName element in order. An empty list leaves the
                ' request without a name filter, and a null list throws, which ends in the
                ' exception branch.
                For Each fullName In FullNames
                    .CreateElement("FullName", fullName)
                Next
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemSalesTaxGroupQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If


            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If

            GetAttributes(TableNameQB)
            ' A status code other than "0" leaves the public Status fields unchanged and returns
            ' an empty list.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)


                Return itemSalesTaxGroupList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTaxGroup)
            End If


        Catch ex As Exception
            errorMsg = "ItemSalesTaxGroup table. " + "ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemSalesTaxGroup table. " + "ErrorExceptionMessage: " + ex.Message)
            Return New List(Of ItemSalesTaxGroup)
        End Try

    End Function


End Class
