' Queries QuickBooks for item sales tax records and returns them as lists of ItemSalesTax, along
' with a separate record count. Each query method runs the same sequence: check gConnected, reset
' itemSalesTaxList, raise StatusEvent, honour gCancel, build an ItemSalesTaxQueryRq with the
' shared gXmlBuilder, send it into gResponse, then check for cancellation and an empty response
' again. Results pass through globals such as gResponse, gStatusCode, gError and gStatusMessage,
' so one query must finish reading them before another starts. No method throws to its caller:
' failures set errorMsg, raise ErrorEvent and return -1 or a new empty list.
Imports Enumerations
Partial Public Class ItemSalesTaxes
    ''' <summary>
    ''' Every query method replaces this list with a new one, which the walk step then fills and
    ''' which is returned as is. A caller holding an earlier result keeps its old list and does not
    ''' see it cleared.
    ''' </summary>
    Public itemSalesTaxList As List(Of ItemSalesTax) = New List(Of ItemSalesTax)
    Public itemSalesTaxListToUpd As List(Of ItemSalesTax) = New List(Of ItemSalesTax)
    ''' <summary>
    ''' These three status fields are copied from the globals only after a query that returns status
    ''' code "0". A failed query leaves the previous values in place.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""
    ''' <summary>
    ''' This name is passed to GetAttributes and GetRecordCountAttributes after each response is
    ''' received.
    ''' </summary>
    Public Const TableNameQB As String = "ItemSalesTax"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    Public Const TableNameDB As String = "itemsalestax"
    Public Const EnumTableName As qbTableName = qbTableName.ItemSalesTax
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' All four events are raised on the calling thread during a query: StatusEvent before and
    ''' after the request, CancelEvent when gCancel is set, and ErrorEvent with a message that
    ''' starts with the table name.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler

    ''' <summary>
    ''' ClearErrorList swaps in a new list instead of emptying this one, so a list obtained earlier
    ''' from GetErrorList keeps its old entries.
    ''' </summary>
    Private errorList As New List(Of ErrorClass)
    Private mResponseQueue As New Queue(Of String)
    Private mItemSalesTaxParsedQueue As New Queue(Of List(Of ItemSalesTax))

    Public Sub ClearErrorList()
        errorList = New List(Of ErrorClass)
    End Sub

    Public ReadOnly Property GetErrorList As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property

    ' Get item sales tax record count function
    Public Function GetItemSalesTaxRecordCount(
                              Optional ByVal MaxReturned As Integer = 0,
                              Optional ByRef errorMsg As String = "") As Integer
        Try
            ' The connection is checked before any request is built. Every failure path returns
            ' -1, so a genuine count of zero stays distinguishable from an error.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return -1
            End If

            itemSalesTaxList = New List(Of ItemSalesTax)

            Dim Status As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is checked here before sending and again once the response is back, so
            ' a cancel flagged during the round trip still discards the result.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                'declare in QBSDK as:              <!ELEMENT ItemSalesTaxQueryRq ((ListID | FullName)*, MetaData?, OwnerID*)>
                .OpenAggregateOnly("ItemSalesTaxQueryRq", "MetaDataOnly", "Start", "")
                ' Integer.MaxValue, 2147483647, is used as the limit here so that the count covers
                ' every record.
                .CreateElement("MaxReturned", Integer.MaxValue)
                ' check OwnerID list
                .CreateElement("OwnerID", 0)
                .EndAggregate("ItemSalesTaxQueryRq")
                gResponse = gXmlBuilder.NewSendRequest()
            End With

            ' A fresh builder is stored in the global after the send, so the next request never
            ' starts from this request's document.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If
            ' An empty response means the send produced nothing to read, so the global error and
            ' status texts are reported instead.
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return -1
            End If

            GetRecordCountAttributes(TableNameQB)

            ' TryParse both checks gRetCount and stores the parsed value in the global
            ' gtotalRecord. For example, "42" sets gtotalRecord to 42 and the method returns 42,
            ' while "" falls through to -1 and leaves gtotalRecord at 0.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                Return Integer.Parse(gRetCount)
            End If

            Return -1
        Catch ex As Exception
            ' Any exception thrown while building, sending or reading is turned into the same -1
            ' result, with the exception text placed in errorMsg.
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " + ex.Message)
            Return -1
        End Try
    End Function

    ' Get all item sales tax function
    Public Function GetAllItemSalesTax(
                Optional ByVal ActiveStatus As qbActiveStatus = qbActiveStatus.All,
                Optional ByVal MaxReturned As Integer = 0,
                Optional ByRef errorMsg As String = "") As List(Of ItemSalesTax)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If

            ' The list is reset before the connection-dependent work, so a cancelled or failed
            ' call also leaves itemSalesTaxList empty.
            itemSalesTaxList = New List(Of ItemSalesTax)

            Dim Status As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                'declare in QBSDK as:              <!ELEMENT ItemSalesTaxQueryRq ((ListID | FullName)*, MetaData?, OwnerID*)>
                .OpenAggregateOnly("ItemSalesTaxQueryRq", "", "", "")
                ' ActiveStatus goes for All too: left out, QuickBooks answers active records only.
                .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(EnumType.qbActiveStatus).GetEnumXMLtagByCode(CInt(ActiveStatus)))

                ' MaxReturned is sent only when it is positive. A value of 0 or less leaves the
                ' element out, so no limit is requested.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If
                ' check OwnerID list
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemSalesTaxQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If

            GetAttributes(TableNameQB)

            ' Only status code "0" counts as success. Any other code returns an empty list, and
            ' the status fields keep their earlier values.
            If gStatusCode = "0" Then

                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' WalkItemSalesTaxQueryRs receives the freshly created itemSalesTaxList, and that
                ' same object is returned to the caller.
                WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                Return itemSalesTaxList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If
        Catch ex As Exception
            ' Exceptions come back as an empty list rather than a -1 count. An empty result
            ' therefore looks the same whether nothing matched or the call failed, and only
            ' errorMsg or ErrorEvent tells the two apart.
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of ItemSalesTax)
        End Try

    End Function

    ' Get item sales tax by listids function
    Public Function GetItemSalesTaxByListIDs(ByVal ListIDs As List(Of String),
                              Optional ByVal MaxReturned As Integer = 0,
                              Optional ByRef errorMsg As String = "") As List(Of ItemSalesTax)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If

            itemSalesTaxList = New List(Of ItemSalesTax)

            Dim Status As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                'declare in QBSDK as:              <!ELEMENT ItemSalesTaxQueryRq ((ListID | FullName)*, MetaData?, OwnerID*)>
                .OpenAggregateOnly("ItemSalesTaxQueryRq", "", "", "")

                ' Each ID becomes its own ListID element. An empty ListIDs sends no ID filter, so
                ' the query is not narrowed by ID. A Nothing list throws at the loop and ends in
                ' the Catch with an empty result.
                For Each ListId As String In ListIDs
                    .CreateElement("ListID", ListId)
                Next

                ' As in GetAllItemSalesTax, the limit is written after the ListID elements and
                ' only when it is positive.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                ' check OwnerID list
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemSalesTaxQueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If

            GetAttributes(TableNameQB)

            ' Success follows the same rule as GetAllItemSalesTax: the status fields are copied
            ' and the walk step fills the list only when the code is "0".
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                Return itemSalesTaxList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If
        Catch ex As Exception
            ' Errors raised while iterating ListIDs or reading the response end up here with the
            ' same message format as the other queries.
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of ItemSalesTax)
        End Try
    End Function

    ' Get item sales tax by full names function
    Public Function GetItemSalesTaxByFullNames(ByVal FullNames As List(Of String),
                              Optional ByVal MaxReturned As Integer = 0,
                              Optional ByRef errorMsg As String = "") As List(Of ItemSalesTax)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If

            itemSalesTaxList = New List(Of ItemSalesTax)

            Dim Status As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                'declare in QBSDK as:              <!ELEMENT ItemSalesTaxQueryRq ((ListID | FullName)*, MetaData?, OwnerID*)>
                .OpenAggregateOnly("ItemSalesTaxQueryRq", "", "", "")

                ' Each name becomes its own FullName element, in the order given. An empty
                ' FullNames sends no name filter, and a Nothing list throws into the Catch below.
                For Each FullName As String In FullNames
                    .CreateElement("FullName", FullName)
                Next

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If
                ' check OwnerID list
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemSalesTaxQueryRq")
                ' The request goes out through the same builder the elements were written to, and
                ' the reply overwrites whatever gResponse held from an earlier query.
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If

            GetAttributes(TableNameQB)

            ' Only status code "0" fills and returns the list. Any other code reports the global
            ' error text and returns a new empty list.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                Return itemSalesTaxList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If
        Catch ex As Exception
            ' As in the other list queries, an exception yields an empty list, so callers must
            ' check errorMsg to tell a failure from a query with no matching names.
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of ItemSalesTax)
        End Try
    End Function

End Class
