Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Enumerations

Partial Public Class ItemReceipts

#Region "Public Properties"

    ''' <summary>
    ''' Each query call replaces itemReceiptList with a new list, and the Get methods return that
    ''' same instance on success.
    ''' </summary>
    Public itemReceiptList As New List(Of ItemReceipt)
    Public itemReceiptListToUpd As New List(Of ItemReceipt)

    ''' <summary>
    ''' These are set only after a query whose status code is "0". Failed calls leave them
    ''' untouched.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""
    ''' <summary>
    ''' TableNameQB builds the request tag names, e.g. "ItemReceipt" &amp; "QueryRq" gives
    ''' "ItemReceiptQueryRq".
    ''' </summary>
    Public Const TableNameQB As String = "ItemReceipt"
    Public Const TableNameDB As String = "itemreceipt"
    Public Const EnumTableName As qbTableName = qbTableName.ItemReceipt
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

#End Region

#Region "Private Properties"

    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Every failure raises ErrorEvent, and every early stop after gCancel raises CancelEvent
    ''' instead.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler

#End Region

#Region "Public Methods"
    Private errorList As List(Of ErrorClass) = New List(Of ErrorClass)
    Private mResponseQueue As New Queue(Of String)
    Private mItemReceiptParsedQueue As New Queue(Of List(Of ItemReceipt))
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False


    ''' <summary>
    ''' This replaces the list instead of clearing it, so a reference obtained earlier from
    ''' GetErrorList keeps its old entries.
    ''' </summary>
    Public Sub ClearErrorList()

        errorList = New List(Of ErrorClass)

    End Sub


    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)

        Get
            Return errorList
        End Get

    End Property

    ''' <summary>
    ''' Returns the ItemReceipt record count. It returns -1 when there is no connection, on cancel,
    ''' when the send returns nothing, when the count cannot be parsed, or on an exception. Callers
    ''' must test for -1, not 0.
    ''' </summary>
    Public Function GetItemReceiptRecordCount(Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & errorMsg)
                Return -1
            End If
            ' The record list is reset here too, even though the count query never fills it.
            itemReceiptList = New List(Of ItemReceipt)
            Dim ListID As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                'Build the next request with .xxx method calls
                .NewClear()
                ' The MetaDataOnly attribute asks QuickBooks for the number of matching records
                ' without their bodies. GetRecordCountAttributes then reads that number into
                ' gRetCount.
                .OpenAggregateOnly(TableNameQB & "QueryRq", "MetaDataOnly", "Start", "")
                ' The cap is set to Integer.MaxValue (2147483647) so that the count is not limited
                ' by a smaller default.
                .CreateElement("MaxReturned", "2147483647")
                'Required for single QBwares connector if multiple company files are open
                .CreateElement("OwnerID", "0")
                'close ItemReceipt Query aggregate
                .EndAggregate(TableNameQB & "QueryRq")
                'This Function sends the assembled request back to quickbooks
                'and places the result in the GResponse Global
                gResponse = gXmlBuilder.NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel raised while the request was in flight discards the response here, before
            ' it is parsed.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            ' An empty response means the send failed, and gError and gStatusMessage hold the
            ' reason.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If

            Call GetRecordCountAttributes(TableNameQB)

            ' TryParse also stores the count in the global gtotalRecord. A missing or non-numeric
            ' gRetCount gives -1, the same value used for every failure and cancellation.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                Return Integer.Parse(gRetCount)
            Else
                Return -1
            End If

        Catch ex As Exception
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Returns the parsed receipts, optionally filtered by active status and capped by MaxReturned.
    ''' Every failure or cancel returns a new empty list. errorMsg is set on failures but not on
    ''' cancel, so an empty list alone does not mean nothing matched.
    ''' </summary>
    Public Function GetAllItemReceipt(Optional ByVal ActiveStatus As qbActiveStatus = qbActiveStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemReceipt)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & errorMsg)
                Return New List(Of ItemReceipt)
            End If
            ' Each call builds a new list, so a list returned by an earlier call is left unchanged
            ' by this one.
            itemReceiptList = New List(Of ItemReceipt)
            Dim ListID As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                'Build the next request with .xxx method calls
                .NewClear()
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                ' A MaxReturned of 0 or less omits the element, so the result is not capped by
                ' this method.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                ' NotSet writes no ActiveStatus element. Any other value is sent as its qbXML tag
                ' text.
                If ActiveStatus <> qbActiveStatus.All Then
                    .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
                End If

                'Required for single QBwares connector if multiple company files are open
                .CreateElement("OwnerID", "0")
                'close ItemReceipt Query aggregate
                .EndAggregate(TableNameQB & "QueryRq")
                'This Function sends the assembled request back to quickbooks
                'and places the result in the GResponse Global
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

            Call GetAttributes(TableNameQB)

            ' "0" is the success status. The public Status fields are copied only on success, so
            ' after a failed call they still hold the values of the last successful one.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'Walk down the tree down to the transaction node
                Call WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                Return itemReceiptList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If
        Catch ex As Exception
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try

    End Function

    ''' <summary>
    ''' Returns receipts for the single ListID plus every entry in ListIDs. Failures and cancels
    ''' behave as in GetAllItemReceipt.
    ''' </summary>
    Public Function GetItemReceiptByListIDs(ListID As String, ListIDs As List(Of String), Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemReceipt)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & errorMsg)
                Return New List(Of ItemReceipt)
            End If
            itemReceiptList = New List(Of ItemReceipt)
            Dim localListIds As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            Dim gListIDs As New List(Of String)
            ' When ListIDs is given it is copied, so ListID is not appended to the caller's own
            ' list. If both arguments are Nothing, the loop writes no ListID element and the
            ' request carries no ID filter.
            If Not IsNothing(ListIDs) Then gListIDs = New List(Of String)(ListIDs)
            If Not IsNothing(ListID) Then gListIDs.Add(ListID)

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                'Build the next request with .xxx method calls
                .NewClear()
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                For Each id As String In gListIDs
                    .CreateElement("ListID", id)
                Next
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                'Required for single QBwares connector if multiple company files are open
                .CreateElement("OwnerID", "0")
                'close ItemReceipt Query aggregate
                .EndAggregate(TableNameQB & "QueryRq")
                'This Function sends the assembled request back to quickbooks
                'and places the result in the GResponse Global
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

            Call GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'Walk down the tree down to the transaction node
                Call WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                Return itemReceiptList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If
        Catch ex As Exception
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try

    End Function

    ''' <summary>
    ''' Returns receipts for the single FullName plus every entry in FullNames. Failures and cancels
    ''' behave as in GetAllItemReceipt.
    ''' </summary>
    Public Function GetItemReceiptByFullNames(FullName As String, FullNames As List(Of String), Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemReceipt)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & errorMsg)
                Return New List(Of ItemReceipt)
            End If
            itemReceiptList = New List(Of ItemReceipt)
            Dim fullNameList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            Dim grFullNames As New List(Of String)
            ' When FullNames is given it is copied, so FullName is not appended to the caller's
            ' own list. If both are Nothing, no FullName element is written and the request
            ' carries no name filter.
            If Not IsNothing(FullNames) Then grFullNames = New List(Of String)(FullNames)
            If Not IsNothing(FullName) Then grFullNames.Add(FullName)

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                'Build the next request with .xxx method calls
                .NewClear()
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                For Each fn As String In grFullNames
                    .CreateElement("FullName", fn)
                Next
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                'Required for single QBwares connector if multiple company files are open
                .CreateElement("OwnerID", "0")
                'close ItemReceipt Query aggregate
                .EndAggregate(TableNameQB & "QueryRq")
                'This Function sends the assembled request back to quickbooks
                'and places the result in the GResponse Global
                gResponse = .NewSendRequest()
            End With
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

            Call GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'Walk down the tree down to the transaction node
                Call WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                Return itemReceiptList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If
        Catch ex As Exception
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try

    End Function

#End Region

End Class
