' Queries QuickBooks for Bill transactions over qbXML and turns the responses into lists of Bill
' objects; it also has a count-only query. Each public method runs the same sequence. It checks
' gConnected, resets billList, raises StatusEvent, checks gCancel, builds a BillQueryRq in the
' shared gXmlBuilder and sends it. It checks gCancel again and then reads status attributes out of
' gResponse. Request results and status pass through shared globals such as gResponse,
' gStatusCode, gError, gStatusMessage and gRetCount, so each call overwrites what the previous one
' left there. Failures are reported by setting errorMsg, raising ErrorEvent and returning -1 or an
' empty list.
Imports System.Xml
Imports System.Data.SqlClient
Imports Enumerations
Imports SDKDatabase

Partial Public Class Bills

#Region " Class Data  "

    ''' <summary>
    ''' Filled by WalkBillQueryRs and returned by reference on success. Each query method assigns a
    ''' new list here before querying, so a list handed out by an earlier call keeps its contents.
    ''' </summary>
    Private billList As List(Of Bill) = New List(Of Bill)
    Private billListToUpd As List(Of Bill) = New List(Of Bill)

    ''' <summary>
    ''' These fields are copied from the globals only when a query returns status "0". After a
    ''' failed query they still hold the values from the last successful one.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""

    Public Const TableNameDB As String = "bill"
    Public Const EnumTableName As qbTableName = qbTableName.BILL

    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' StatusEvent fires before and after the request is sent. CancelEvent fires whenever gCancel
    ''' is found set. ErrorEvent carries a message prefixed with "Bill table".
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler

    Private errorList As List(Of ErrorClass) = New List(Of ErrorClass)

    Private mResponseQueue As Queue(Of String) = New Queue(Of String)
    Private mBillParsedQueue As Queue(Of List(Of Bill)) = New Queue(Of List(Of Bill))
    Private mRecordCount As Integer = 0
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False

#End Region

#Region " Class Functions "

    ''' <summary>
    ''' Replaces the list instead of clearing it, so a reference obtained earlier from GetErrorList
    ''' keeps its old entries.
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
    ''' Returns the number of bills QuickBooks reports, read from the response attributes rather
    ''' than by counting parsed records. It returns -1 when there is no connection, on cancel, on an
    ''' empty response, on an unparseable count, or on an exception.
    ''' </summary>
    Public Function GetBillRecordCount(Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return -1
            End If

            billList = New List(Of Bill)

            Dim billColumns As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Checking before the request means a cancel that was already pending aborts without
            ' contacting QuickBooks.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                ' The extra arguments ask for metadata only, so the response carries the match
                ' count without the bill records themselves.
                .OpenAggregateOnly("BillQueryRq", "MetaDataOnly", "Start", "")
                ' Integer.MaxValue (2147483647) places no practical limit on the records being
                ' counted.
                .CreateElement("MaxReturned", Integer.MaxValue.ToString)
                .EndAggregate("BillQueryRq")
                gResponse = gXmlBuilder.NewSendRequest()
            End With

            ' A fresh builder replaces the one just used, so the next request starts from an empty
            ' document.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' This second check runs after the round trip, so a cancel raised during the request
            ' discards the response.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            ' An empty response means the send failed. gError and gStatusMessage, set by the send,
            ' describe the failure.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If

            'Attributes are the attributes from the XML return, not from the parameters 
            GetRecordCountAttributes(TableNameQB)

            ' TryParse also stores the count in the global gtotalRecord. For example, gRetCount
            ' "42" sets gtotalRecord to 42 and returns 42. A value like "abc" makes TryParse store
            ' 0 there, and the method returns -1.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                Return Integer.Parse(gRetCount)
            Else
                Return -1
            End If

        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns every bill, optionally filtered by paid status and capped by MaxReturned. On any
    ''' failure it returns a new empty list rather than Nothing, so callers can tell failure from no
    ''' matches only through errorMsg or ErrorEvent.
    ''' </summary>
    Public Function GetAllBill(Optional ByVal IncludeLineItems As Boolean = False, _
                       Optional ByVal IncludeLinkedTxns As Boolean = False, _
                       Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, _
                       Optional ByVal MaxReturned As Integer = 0, _
                       Optional ByRef errorMsg As String = "") As List(Of Bill)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            billList = New List(Of Bill)

            Dim billColumns As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()

                ' qbXML validates child elements in schema order, so MaxReturned comes first, then
                ' PaidStatus, then the Include flags.
                .OpenAggregateOnly("BillQueryRq", "", "", "")
                ' Only a positive limit is written. 0, the default, or a negative value sends no
                ' MaxReturned element, leaving the result uncapped by this request.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                ' qbPaidStatus.All sends no PaidStatus element. Any other code is turned into its
                ' qbXML tag text through the gEnum lookup for the qbPaidStatus type.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                ' Each flag is sent as "1" only when True. When False the element is left out, so
                ' QuickBooks applies its own default.
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("BillQueryRq")

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

            'Attributes are the attributes from the XML return, not from the parameters 
            GetAttributes(TableNameQB)

            ' Status code "0" is treated as success. Only then are the public Status fields
            ' updated and the response parsed. Any other code goes to the error branch, and
            ' billList stays empty.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'this is for single add, mod and query
                WalkBillQueryRs(billList, "", False, False)
                Return billList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)
        End Try

    End Function

    ''' <summary>
    ''' Queries bills by transaction ID. The TxnIDs list and the single TxnID are merged into one
    ''' request. If both are Nothing, no TxnID element is written and the query is unfiltered by ID.
    ''' </summary>
    Public Function GetBillByTxnIDs(ByVal TxnID As String, _
                            Optional ByVal TxnIDs As List(Of String) = Nothing, _
                            Optional ByVal IncludeLineItems As Boolean = False, _
                            Optional ByVal IncludeLinkedTxns As Boolean = False, _
                            Optional ByVal MaxReturned As Integer = 0, _
                            Optional ByRef errorMsg As String = "") As List(Of Bill)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            billList = New List(Of Bill)

            Dim billColumns As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            'if user sends some Bills then these will be used, if none then all Bill will be retrieved
            Dim argTxnIDs As New List(Of String)
            ' Copying the caller's list keeps the caller's list unchanged when TxnID is appended
            ' below.
            If Not IsNothing(TxnIDs) Then argTxnIDs = New List(Of String)(TxnIDs)
            ' The single ID goes after the list entries. For example, TxnIDs {"A","B"} with TxnID
            ' "C" sends TxnID elements in the order A, B, C.
            If Not IsNothing(TxnID) Then argTxnIDs.Add(TxnID)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("BillQueryRq", "", "", "")
                ' The TxnID elements are written before MaxReturned and the Include flags, in the
                ' same element order as GetAllBill.
                For Each TxnIDloop As String In argTxnIDs
                    .CreateElement("TxnID", TxnIDloop)
                Next
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("BillQueryRq")

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

            'Attributes are the attributes from the XML return, not from the parameters 
            GetAttributes(TableNameQB)

            ' On status "0", the Status fields are updated and the bills are parsed. Otherwise an
            ' empty list is returned with the error reported.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'this is for single add, mod and query
                WalkBillQueryRs(billList, "", False, False)
                Return billList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)
        End Try
    End Function
    ''' <summary>
    ''' Queries bills by reference number, merging RefNumbers and RefNumber in the same way
    ''' GetBillByTxnIDs merges IDs. Case sensitivity is one switch for the whole request, and
    ''' PaidStatus can narrow the matches further.
    ''' </summary>
    Public Function GetBillByRefNumbers(ByVal RefNumber As String, _
                                Optional ByVal RefNumbers As List(Of String) = Nothing, _
                                Optional ByVal RefNumberCaseSensitive As Boolean = False, _
                                Optional ByVal IncludeLineItems As Boolean = False, _
                                Optional ByVal IncludeLinkedTxns As Boolean = False, _
                                Optional ByVal PaidStatus As qbPaidStatus = qbPaidStatus.All, _
                                Optional ByVal MaxReturned As Integer = 0, _
                                Optional ByRef errorMsg As String = "") As List(Of Bill)
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            billList = New List(Of Bill)

            Dim billColumns As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            'if user sends some Bills then these will be used, if none then all Bill will be retrieved
            Dim argRefNumbers As New List(Of String)
            ' The copy leaves the caller's list untouched when RefNumber is appended after its
            ' entries.
            If Not IsNothing(RefNumbers) Then argRefNumbers = New List(Of String)(RefNumbers)
            If Not IsNothing(RefNumber) Then argRefNumbers.Add(RefNumber)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("BillQueryRq", "", "", "")
                For Each RefNumberloop As String In argRefNumbers
                    ' The flag picks the element name for every value in the request. For example,
                    ' with True, the numbers {"10","11"} become two RefNumberCaseSensitive
                    ' elements, and no request mixes the two kinds.
                    If RefNumberCaseSensitive Then
                        .CreateElement("RefNumberCaseSensitive", RefNumberloop)
                    Else
                        .CreateElement("RefNumber", RefNumberloop)
                    End If
                Next
                ' As in the other queries, MaxReturned is written only when positive and comes
                ' after the reference-number elements.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                ' PaidStatus is written before the Include flags, matching the order used in
                ' GetAllBill.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("BillQueryRq")

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

            'Attributes are the attributes from the XML return, not from the parameters 
            GetAttributes(TableNameQB)

            ' Success handling matches the other queries: the status is copied, the response is
            ' walked into billList, and that same list is returned.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'this is for single add, mod and query
                WalkBillQueryRs(billList, "", False, False)
                Return billList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Bill)
            End If

        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Bill)
        End Try
    End Function

#End Region

End Class
