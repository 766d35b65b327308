' Queries QuickBooks for AR credit card refund transactions by building qbXML query requests with
' a shared XML builder and reading the reply through shared global state (gResponse, gStatusCode,
' gError and similar). Each query method runs the same sequence: check the global connection and
' cancel flags, build and send a QueryRq aggregate, check cancel again, read the status
' attributes, then parse the response into aRRefundCreditCardList. Progress, cancellation and
' failures are reported through events and the ByRef errorMsg instead of thrown exceptions. A
' failed list query returns a fresh empty list, and a failed count returns -1.
Imports System.Linq.Expressions
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports System.Xml
Imports Enumerations

Partial Public Class ARRefundCreditCards
    ''' <summary>
    ''' Each query method replaces this with a new list right after the connection check. A
    ''' successful list query returns this same instance, so a caller keeps its earlier result when
    ''' a later query runs.
    ''' </summary>
    Public aRRefundCreditCardList As New List(Of ARRefundCreditCard)

    'used to update. List will be use to compare changes
    Public aRRefundCreditCardListToUpd As New List(Of ARRefundCreditCard)
    ''' <summary>
    ''' These three status fields are set only when the reply's status code is "0". After a failed
    ''' query they still hold the values from the last successful one.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""
    ''' <summary>
    ''' TableNameQB is used both to build request element names, e.g. "ARRefundCreditCard" &amp;
    ''' "QueryRq", and as the prefix of every ErrorEvent message.
    ''' </summary>
    Public Const TableNameQB As String = "ARRefundCreditCard"
    Public Const TableNameDB As String = "arrefundcreditcard"
    Public Const EnumTableName As qbTableName = qbTableName.arrefundcreditcard
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = False
    'fire on every event
    Public Event StatusEvent As StatusEventEventHandler
    'only appear if event found
    Public Event RecordEvent As RecordEventEventHandler
    ''' <summary>
    ''' CancelEvent is raised whenever the global gCancel flag is found set. Each query checks it
    ''' once before building the request and once after sending it.
    ''' </summary>
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler
    Private errorList As New List(Of ErrorClass)

    Private mResponseQueue As New Queue(Of String)
    Private mRecordCount As Integer = 0
    Private mARRefundCreditCardParsedQueue As New Queue(Of List(Of ARRefundCreditCard))
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False

    ''' <summary>
    ''' This assigns a new list instead of clearing the old one, so a list already obtained from
    ''' GetErrorList keeps its entries.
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
    ''' This will get the record count of ARRefundCreditCard
    ''' </summary>
    ''' <param name="errorMsg">Optional Parameter: Returns Error Message</param>
    ''' <returns>Return ARRefundCreditCardRecordCount as integer</returns>
    Public Function GetARRefundCreditCardRecordCount(Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer
        Try

            ' The connection check runs before the list field is reset, so on this path the
            ' previous results are left in place.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return -1
            End If
            ' The count query never fills this list, but it is still emptied here, which discards
            ' any earlier query results.
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim responseList As New List(Of String)

            'build xml string
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                'open ARRefundCreditCardQueryRq root request, assign MetaDataOnly attribute and add EndAggregate with ARRefundCreditCardQueryRq name
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "MetaDataOnly", "Start", "")
                ' 2147483647 is Integer.MaxValue. The metadata-only request therefore counts every
                ' matching record instead of one page of them.
                .CreateElement("MaxReturned", "2147483647")
                .EndAggregate("ARRefundCreditCardQueryRq")
                gResponse = gXmlBuilder.NewSendRequest()
            End With

            ' The builder is replaced with a fresh instance after sending so that the next request
            ' does not start from this request's content.
            gXmlBuilder = New XMLBLDR


            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            ' An empty response means the send produced nothing. gError and gStatusMessage are the
            ' only details available and are copied into errorMsg.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If

            ' GetRecordCountAttributes is expected to leave the count text in gRetCount. TryParse
            ' also stores the value into gtotalRecord as a side effect. "37" stores 37 and returns
            ' 37; a non-numeric value sets gtotalRecord to 0 and returns -1.
            GetRecordCountAttributes(TableNameQB)
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                Return Integer.Parse(gRetCount)
            Else
                Return -1
            End If

        Catch ex As Exception
            ' Every exception is caught and reported as -1, so the caller cannot tell it apart
            ' from no connection, a cancel or an empty response except by reading errorMsg.
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' This sub will get all ARRefundCreditCard with no filter
    ''' </summary>
    ''' <param name="IncludeLineItems"></param>
    ''' <param name="MaxReturned"></param>
    ''' <returns>Return aRRefundCreditCardList of ARRefundCreditCard</returns>
    Public Function GetAllARRefundCreditCard(Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim responseList As New List(Of String)

            'build xml string
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                'open TableNameQbQueryRq root request and add EndAggregate with TableNameQbQueryRq name
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                ' MaxReturned is only written when positive. With the default 0, the request
                ' carries no limit element at all.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                ' IncludeLineItems is sent as the literal "1" and is omitted entirely when False.
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate(TableNameQB & "QueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR


            'QBSDK_Transmission
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            ' GetAttributes reads the reply's status attributes into the gStatus globals. The code
            ' checks these before any parsing is attempted.
            GetAttributes(TableNameQB)

            'we must check status code before parse
            If gStatusCode = "0" Then
                'set status code/severity/message to object
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The parser fills the shared list field, and that same field is returned, so the
                ' returned object is the one held by aRRefundCreditCardList.
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)
                Return aRRefundCreditCardList
            Else
                ' A non-zero status returns a new empty list rather than the field. The field
                ' stays empty because it was reset at the start of the call.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If


        Catch ex As Exception
            ' A parse or send exception ends up here and also yields an empty list,
            ' indistinguishable by return value from a query that simply matched nothing.
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try

    End Function

    ''' <summary>
    ''' This sub will get selected ARRefundCreditCard with TxnID filter
    ''' </summary>
    ''' <param name="TxnIDs"></param>
    ''' <param name="IncludeLineItems"></param>
    ''' <param name="MaxReturned"></param>
    ''' <returns>Return aRRefundCreditCardList of ARRefundCreditCard</returns>
    Public Function GetARRefundCreditCardByTxnIDs(ByVal TxnIDs As List(Of String), Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If
            ' The list field is reset before the cancel check, so a cancelled call still discards
            ' the previous results.
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim responseList As New List(Of String)

            'build xml string
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                'open TableNameQbQueryRq root request and add EndAggregate with TableNameQbQueryRq name
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                ' Each id becomes its own TxnID element in one request. An empty TxnIDs list adds
                ' no filter, so the request matches the unfiltered query. A Nothing list makes For
                ' Each throw, which the Catch turns into an empty result.
                For Each TxnID As String In TxnIDs
                    .CreateElement("TxnID", TxnID)
                Next
                ' The filters are written before MaxReturned and IncludeLineItems. Keep that order
                ' if new elements are added.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate(TableNameQB & "QueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR


            'QBSDK_Transmission
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            GetAttributes(TableNameQB)

            'we must check status code before parse
            If gStatusCode = "0" Then
                'set status code/severity/message to object
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' This uses the same parse path as the unfiltered query, so filtered results land
                ' in, and are returned as, the shared list field.
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)
                Return aRRefundCreditCardList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If


        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try

    End Function

    ''' <summary>
    ''' This sub will get selected ARRefundCreditCard with RefNumber filter
    ''' </summary>
    ''' <param name="RefNumbers"></param>
    ''' <param name="RefNumberCaseSensitive"></param>
    ''' <param name="IncludeLineItems"></param>
    ''' <param name="MaxReturned"></param>
    ''' <returns>Return aRRefundCreditCardList of ARRefundCreditCard</returns>
    Public Function GetARRefundCreditCardByRefNumbers(ByVal RefNumbers As List(Of String), Optional ByVal RefNumberCaseSensitive As Boolean = False, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim responseList As New List(Of String)

            'build xml string
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                'open TableNameQbQueryRq root request and add EndAggregate with TableNameQbQueryRq name
                .OpenAggregateOnly(TableNameQB & "QueryRq", "", "", "")
                ' One element is written per reference number. The single case-sensitivity flag
                ' picks the element name for every item, so one request cannot mix both kinds. For
                ' example, {"A1","a1"} with False gives two RefNumber elements.
                For Each RefNumber As String In RefNumbers
                    If RefNumberCaseSensitive = True Then
                        ' When RefNumberCaseSensitive is True, the element name itself carries the
                        ' case-sensitive form, and the value is the same reference number.
                        .CreateElement("RefNumberCaseSensitive", RefNumber)
                    Else
                        .CreateElement("RefNumber", RefNumber)
                    End If
                Next
                ' As in the other queries, a limit is only added for positive MaxReturned, applied
                ' after all reference-number filters.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate(TableNameQB & "QueryRq")
                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR


            'QBSDK_Transmission
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            ' The status is read before parsing, so an error reply is never walked into the list.
            GetAttributes(TableNameQB)

            'we must check status code before parse
            If gStatusCode = "0" Then
                'set status code/severity/message to object
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)
                Return aRRefundCreditCardList
            Else
                ' The error text combines gError and gStatusMessage from the last request, so it
                ' describes whatever the builder and globals last recorded.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If


        Catch ex As Exception
            ' Exceptions from building, sending or parsing all end here and return a new empty
            ' list, leaving the field reset from the start of the call.
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try

    End Function

End Class
