' Queries QuickBooks for fixed-asset items through qbXML requests and returns the parsed records
' as lists of ItemFixedAsset. Every public query follows one path: check the shared connection and
' cancel flags, build an ItemFixedAssetQueryRq with gXmlBuilder, and send it. It then reads the
' status values from gResponse and, when the status code is "0", hands itemFixedAssetList to
' WalkItemFixedAssetQueryRs. The methods share that field and the g-prefixed response, status and
' error values, which this class uses but does not declare, so overlapping calls would overwrite
' each other's responses. Failures are reported three ways at once: an ErrorEvent, the ByRef
' errorMsg text, and an empty list or -1 as the result.
Imports Enumerations

Partial Public Class ItemFixedAssets
    ''' <summary>
    ''' Replaced with a new list at the start of every query. On success that same instance is
    ''' returned, so a caller's list is not emptied by a later query, but it no longer matches this
    ''' field.
    ''' </summary>
    Public itemFixedAssetList As List(Of ItemFixedAsset) = New List(Of ItemFixedAsset)
    Public itemFixedAssetListToUpd As List(Of ItemFixedAsset) = New List(Of ItemFixedAsset)


    ''' <summary>
    ''' Copied from the shared status values only when a query succeeds. After a failed query they
    ''' still hold the status of the last successful one.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""

    Public Const TableNameQB As String = "ItemFixedAsset"
    Public Const TableNameDB As String = "itemfixedasset"
    Public Const EnumTableName As qbTableName = Enumerations.qbTableName.ItemFixedAsset
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    Private mRecordCount As Integer = 0
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()
    Public Event ErrorEvent(_Message As String)
    Private errorList As New List(Of ErrorClass)
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in append mode.
    Private mRefreshing As Boolean = False

    ''' <summary>
    ''' Swaps in a new list instead of clearing the old one, so a list obtained earlier from
    ''' GetErrorList keeps its entries.
    ''' </summary>
    Public Sub ClearErrorList()
        errorList = New List(Of ErrorClass)
    End Sub
    ''' <summary>
    ''' Returns the live list, not a copy, until ClearErrorList replaces it.
    ''' </summary>
    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property


    Private mResponseQueue As New Queue(Of String)
    Private mItemFixedAssetParsedQueue As New Queue(Of List(Of ItemFixedAsset))


    ''' <summary>
    ''' Counts records with a metadata-only query. It returns -1 when there is no connection, on
    ''' cancellation, on an empty response, on an unparsable count or on an exception. As a side
    ''' effect of the TryParse below, the count is also stored in gtotalRecord.
    ''' </summary>
    Public Function GetItemFixedAssetRecordCount(Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return -1
            End If

            ' Reset even though this method never fills it, so a count call also discards the
            ' previous query's records.
            itemFixedAssetList = New List(Of ItemFixedAsset)

            Dim ListItemIDs As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemFixedAssetQueryRq", "MetaDataOnly", "Start", "")
                ' 2147483647 is Integer.MaxValue, so the count is not capped by a row limit.
                .CreateElement("MaxReturned", "2147483647")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemFixedAssetQueryRq")
            End With

            ' The builder is replaced right after the send, so no request content carries over
            ' into the next query.
            gResponse = gXmlBuilder.NewSendRequest()
            gXmlBuilder = Nothing
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' Cancellation is checked again after the round trip, and a response that already
            ' arrived is then dropped.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            ' An empty response is treated as a failure; the shared gError and gStatusMessage
            ' supply the text reported.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If

            GetRecordCountAttributes(TableNameQB)
            Dim ret As Integer = -1
            ' TryParse writes the parsed value into gtotalRecord, or 0 when parsing fails.
            ' Example: gRetCount "37" sets gtotalRecord to 37 and returns 37, while "" or "abc"
            ' leaves ret at -1.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                ret = Integer.Parse(gRetCount)
            End If
            Return ret
        Catch exception As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & exception.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & exception.Message)
            Return -1
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Fetches fixed-asset items that match ActiveStatus. The result is capped at MaxReturned when
    ''' that is above zero; 0 or a negative value sends no limit. Any failure returns a new empty
    ''' list, so an empty result alone does not tell an error apart from no matches; check errorMsg
    ''' or listen for ErrorEvent.
    ''' </summary>
    Public Function GetAllItemFixedAsset(Optional ActiveStatus As qbActiveStatus = qbActiveStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemFixedAsset)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ItemFixedAsset)
            End If

            itemFixedAssetList = New List(Of ItemFixedAsset)

            Dim ListItemIDs As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemFixedAssetQueryRq", "", "", "")
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                ' ActiveStatus goes for All too: left out, QuickBooks answers active records only.
                .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
                ' OwnerID 0 asks for the public data extensions (custom fields) along with each
                ' record.
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemFixedAssetQueryRq")
            End With

            gResponse = gXmlBuilder.NewSendRequest()
            gXmlBuilder = Nothing
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemFixedAsset)
            End If


            ' This must run before the status test below, which reads gStatusCode.
            GetAttributes(TableNameQB)

            ' Only the code "0" counts as success. Any other code, whatever its severity, ends in
            ' an ErrorEvent and an empty list.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)

                ' This returns the field instance itself, so changes the caller makes show in
                ' itemFixedAssetList until the next query replaces it.
                Return itemFixedAssetList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemFixedAsset)
            End If


        Catch ex As Exception
            ' Exceptions from building, sending or walking the response land here. errorMsg and
            ' the event get the same text, prefixed with the table name.
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Fetches items by ListID, and each ID becomes its own ListID element in the request. A
    ''' Nothing ListID is skipped, but empty strings and duplicates are sent as given.
    ''' </summary>
    Public Function GetItemFixedAssetByListIDs(ListID As String, Optional ListIDs As List(Of String) = Nothing, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemFixedAsset)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ItemFixedAsset)
            End If

            itemFixedAssetList = New List(Of ItemFixedAsset)

            Dim ListItemIDs As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If
            ' Copying keeps the caller's ListIDs list unchanged when ListID is appended. Example:
            ' ListIDs {"A","B"} with ListID "C" sends A, B, C in that order.
            Dim combinedListIDs As New List(Of String)
            If Not IsNothing(ListIDs) Then
                combinedListIDs = New List(Of String)(ListIDs)
            End If
            If Not IsNothing(ListID) Then
                combinedListIDs.Add(ListID)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemFixedAssetQueryRq", "", "", "")
                ' With both arguments Nothing, no ListID element is written, so the request
                ' carries only MaxReturned and OwnerID.
                For Each value As String In combinedListIDs
                    .CreateElement("ListID", value)
                Next

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemFixedAssetQueryRq")
            End With

            gResponse = gXmlBuilder.NewSendRequest()
            gXmlBuilder = Nothing
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemFixedAsset)
            End If


            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The same walk as in GetAllItemFixedAsset fills the freshly reset list, so
                ' results from an earlier query never mix in.
                WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)

                Return itemFixedAssetList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemFixedAsset)
            End If


        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as GetItemFixedAssetByListIDs but filters on FullName. FullName is
    ''' appended after the entries in FullNames, and a Nothing FullName is skipped.
    ''' </summary>
    Public Function GetItemFixedAssetByFullNames(FullName As String, Optional FullNames As List(Of String) = Nothing, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemFixedAsset)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ItemFixedAsset)
            End If

            itemFixedAssetList = New List(Of ItemFixedAsset)

            Dim ListItemIDs As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If
            ' Copying leaves the caller's FullNames untouched. Example: FullNames {"Truck"} with
            ' FullName "Van" sends Truck, then Van.
            Dim combinedFullNames As New List(Of String)
            If Not IsNothing(FullNames) Then
                combinedFullNames = New List(Of String)(FullNames)
            End If
            If Not IsNothing(FullName) Then
                combinedFullNames.Add(FullName)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemFixedAssetQueryRq", "", "", "")
                ' Names are written exactly as given, with no trimming or de-duplication. With
                ' nothing to write, the request has no FullName filter at all.
                For Each value As String In combinedFullNames
                    .CreateElement("FullName", value)
                Next

                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemFixedAssetQueryRq")
            End With

            gResponse = gXmlBuilder.NewSendRequest()
            gXmlBuilder = Nothing
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemFixedAsset)
            End If


            GetAttributes(TableNameQB)

            ' Only this branch copies the shared status into StatusCode, StatusSeverity and
            ' StatusMessage; the error branch leaves them as they were.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)

                Return itemFixedAssetList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemFixedAsset)
            End If


        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        Finally

        End Try
    End Function


End Class
