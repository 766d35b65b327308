' Reads Estimate transactions from QuickBooks Desktop by building an EstimateQueryRq qbXML
' request, sending it through the shared global builder and connection, and handing the response
' to shared parsers. Each query method follows the same path: it checks gConnected, resets
' estimateList, checks gCancel, builds and sends the request, checks gCancel again, rejects an
' empty response, reads the status attributes, and parses records only when the status code is
' "0". Callers learn about progress, cancellation and failure through the events, and failures
' also fill the optional ByRef errorMsg. All methods read and write module-level globals such as
' gXmlBuilder, gResponse and gStatusCode, so two queries running at once would overwrite each
' other's request and response state.
Imports Enumerations

Partial Public Class Estimates

    ' Collection all Estimate records returned from QBDesktop
    Public estimateList As New List(Of Estimate)
    ' Collection Estimate record to insert/update into QBDesktop
    Public estimateListToUpd As New List(Of Estimate)

    ' Collect the last status code, severity and message of the latest action
    Public StatusCode As String = ""
    ''' <summary>
    ''' These three fields are written only after a query whose status code is "0". After a failed
    ''' query they keep the values from the last successful one.
    ''' </summary>
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""

     ' QBDesktop Query Name
    Public Const TableNameQB As String = "Estimate"
        ' QBDatabase Table Name
    Public Const TableNameDB As String = "estimate"
    Public Const EnumTableName As qbTableName = qbTableName.Estimate
     ' Is Insert or Update Allow in the QBDesktop
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ' Number of records returned from Query
    Private mRecordCount As Integer = 0


    ''' <summary>
    ''' RaiseEvent runs handlers synchronously inside each query method, so a slow handler holds up
    ''' the QuickBooks round trip. A handler that throws inside a Catch block escapes to the caller.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler

    ''' <summary>
    ''' ClearErrorList replaces this list with a new one instead of emptying it, so a list obtained
    ''' earlier from GetErrorList keeps its old entries.
    ''' </summary>
    Private errorList As New List(Of ErrorClass)
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in append mode.
    Private mRefreshing As Boolean = False

    Private mResponseQueue As New Queue(Of String)

    Private mEstimateParsedQueue As New Queue(Of List(Of Estimate))

    Sub ClearErrorList()
        errorList = New List(Of ErrorClass)

    End Sub
    ''' <summary>
    ''' Returns the live list reference rather than a copy, so callers see changes to it until
    ''' ClearErrorList swaps in a new list.
    ''' </summary>
    Public ReadOnly Property GetErrorList As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property


#Region "Query Estimate Functions"

    ''' <summary>
    ''' Asks QuickBooks only for the number of matching estimates. It returns -1 on a missing
    ''' connection, cancellation, empty response, unreadable count or exception. A real count of
    ''' zero returns 0, so callers must test for -1 specifically. It also resets estimateList even
    ''' though nothing is parsed here, so a previous result held in that field is dropped.
    ''' </summary>
    Public Function GetEstimateRecordCount(Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer
        Try

            '--------------------------------------------------------------
            ' VERIFY QUICKBOOKS CONNECTION
            '--------------------------------------------------------------
            If gConnected = False Then
                ' errorMsg gets a plain message, while ErrorEvent gets the same text prefixed with
                ' the table name. Every failure branch below keeps this split.
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return -1
            End If

            ' Clear all objects
            estimateList = New List(Of Estimate)

            'Collection to store the return list parse from the response of qbdesktop
            Dim parsedList As New List(Of String)

            '--------------------------------------------------------------
            ' QUERY QUICKBOOKS
            '--------------------------------------------------------------
            RaiseEvent StatusEvent("Querying QuickBooks")

            ' Cancellation raises CancelEvent only and leaves errorMsg untouched. A -1 with an
            ' empty errorMsg therefore means cancellation or an unreadable count.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1
            End If


            ' Build QBXML Message to send to QuickBooks to request the estimate record count
            gXmlBuilder = New XMLBLDR
            ' gXmlBuilder is a shared global. It is replaced with a fresh instance here and again
            ' after sending, so no request content carries from one call into the next.
            With gXmlBuilder
                .NewClear()

                ' MetaDataOnly and Start are the qbXML metaData and iterator attribute values.
                ' They ask QuickBooks to report the count in the response attributes without
                ' returning record bodies.
                .OpenAggregateOnly("EstimateQueryRq", "MetaDataOnly", "Start", "")

                ' 2147483647 is Integer.MaxValue, so the reported count is not cut short by a
                ' MaxReturned cap.
                .CreateElement("MaxReturned", "2147483647")

                .EndAggregate("EstimateQueryRq")
            End With

            ' Send request to QuickBooks and receive response
            gResponse = gXmlBuilder.NewSendRequest()

            ' Nullify
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' Checked again after the round trip, so a cancel raised while QuickBooks was
            ' answering discards the response.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1 '"Cancel query - user generated cancel event"
            End If

            'Verify QBXML response 
            If gResponse = "" Then
                ' No response is bad...
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                ' An empty gResponse means no answer came back. The reason is read from the
                ' globals gError and gStatusMessage.
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If

            '--------------------------------------------------------------
            ' SUCCESS
            '--------------------------------------------------------------

            ' Get attributes from EstimateQueryRs
            GetRecordCountAttributes(TableNameQB)

            ' TryParse also stores the count in the global gtotalRecord. For gRetCount "42",
            ' gtotalRecord becomes 42 and 42 is returned. For "" or "abc", TryParse sets
            ' gtotalRecord to 0 and the method falls through to -1.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                Return Integer.Parse(gRetCount)
            End If

            Return -1

        Catch ex As Exception
            ' Any exception from building, sending or reading attributes becomes -1 plus an
            ' ErrorEvent, so nothing is thrown to the caller.
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>Returns all Estimate records
    ''' If no estimate records were found, the list is empty</summary>
    Public Function GetAllEstimate(Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Estimate)
        '
        Try
            '
            ' VERIFY QUICKBOOKS CONNECTION
            '
            If gConnected = False Then
                ' Every failure and cancel path returns a new empty list, not estimateList. An
                ' empty result alone therefore cannot tell "no estimates" from an error; check
                ' errorMsg or listen for ErrorEvent.
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If
            ' Clear all objects
            estimateList = New List(Of Estimate)

            'Collection to store the return list parse from the response of qbdesktop
            Dim parsedList As New List(Of String)


            ' ====================================================================== QUERY QUICKBOOKS ====================================================================== '
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                ' Filters are added only when they differ from their defaults, so a call with no
                ' arguments sends a bare EstimateQueryRq.
                .OpenAggregateOnly("EstimateQueryRq", "", "", "")

                ' A value of 0 or less writes no cap. For example, MaxReturned 50 writes a
                ' MaxReturned element holding "50".
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))

                ' The enum code is turned into its qbXML tag text through the shared gEnum lookup,
                ' not through the enum member's name. A new qbPaidStatus member therefore also
                ' needs an entry in that lookup.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(CInt(PaidStatus)))
                ' The include flags are sent as "1" only when True. False sends no element rather
                ' than "0".
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("EstimateQueryRq")
            End With

            ' Send request to QuickBooks and receive response
            gResponse = gXmlBuilder.NewSendRequest()

            ' Nullify
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

        
            ' ====================================================================== PROCESS RESPONSE ====================================================================== '
            If gResponse = "" Then
                ' No response is bad...
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If


            ' ====================================================================== EXTRACT REQUEST INFO ====================================================================== '
            GetAttributes(TableNameQB)

            ' ====================================================================== PROCESS RESPONSE DATA ====================================================================== '
            If gStatusCode = "0" Then
                ' Status is copied to the instance fields only on this success branch, before
                ' parsing fills estimateList.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' WalkEstimateQueryRs fills estimateList from the response, and the method returns
                ' that same field object. Changes a caller makes to the returned list also show in
                ' estimateList. The next query assigns a new list to the field and leaves lists
                ' already handed out unchanged.
                WalkEstimateQueryRs(estimateList, "", False, False)
                Return estimateList
            Else
                ' Any code other than "0" takes this branch, whatever its severity, and no records
                ' from that response are parsed.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

        Catch ex As Exception
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try
    End Function

    ''' <summary>Returns a list of Estimate records matching the qbdesktop query criteria
    ''' If no record was found, the list is empty.</summary>
    Public Function GetEstimateByTxnIDs(TxnID As String, Optional TxnIDs As List(Of String) = Nothing, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Estimate)
        ' Fetches estimates by transaction ID, merging the list argument and the single-ID
        ' argument into one request. Unlike GetAllEstimate it has no PaidStatus filter. Cancel and
        ' failure paths return empty lists exactly as in GetAllEstimate.
        Try
            ' VERIFY QUICKBOOKS CONNECTION
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            'Clear all objects
            estimateList = New List(Of Estimate)

            'Collection to store the return list parse from the response of qbdesktop
            Dim parsedList As New List(Of String)


            ' ====================================================================== QUERY QUICKBOOKS ====================================================================== '
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If


            ' TxnIDs entries come first, then TxnID. Nothing values are skipped and duplicates are
            ' kept. For TxnIDs {"A","B"} and TxnID "C", three TxnID elements are written in the
            ' order A, B, C.
            Dim uIDs As New List(Of String)
            If Not IsNothing(TxnIDs) Then uIDs.AddRange(TxnIDs)
            ' An empty string is not Nothing, so TxnID = "" is still sent as a TxnID element.
            If Not IsNothing(TxnID) Then uIDs.Add(TxnID)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("EstimateQueryRq", "", "", "")

                ' If both ID arguments are Nothing, the loop writes no TxnID element and the
                ' request carries no ID filter at all.
                For Each item As String In uIDs
                    .CreateElement("TxnID", item)   ' Owner ID + Transaction ID
                Next

                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))

                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("EstimateQueryRq")
            End With

            ' Send request to QuickBooks and receive response
            gResponse = gXmlBuilder.NewSendRequest()

            ' Nullify
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If


            ' ====================================================================== PROCESS RESPONSE ====================================================================== '
            If gResponse = "" Then
                ' No response is bad...
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If


            
            ' ====================================================================== EXTRACT REQUEST INFO ====================================================================== '
            GetAttributes(TableNameQB)


            ' ====================================================================== PROCESS RESPONSE DATA ====================================================================== '
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' Uses the same parse-and-return path as GetAllEstimate, so the result is again
                ' the estimateList field itself.
                WalkEstimateQueryRs(estimateList, "", False, False)
                Return estimateList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If


        Catch ex As Exception
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try
    End Function
        ''' <summary>
        ''' Looks estimates up by reference number. It uses the same merge rules as
        ''' GetEstimateByTxnIDs: list entries first, the single value last, Nothing skipped. Unlike
        ''' that method it also accepts a PaidStatus filter.
        ''' </summary>
        Public Function GetEstimateByRefNumbers(RefNumber As String, Optional RefNumbers As List(Of String) = Nothing, Optional RefNumberCaseSensitive As Boolean = False, Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Estimate)
        Try
            ' VERIFY QUICKBOOKS CONNECTION
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            'Clear all objects
            estimateList = New List(Of Estimate)

            'Collection to store the return list parse from the response of qbdesktop
            Dim parsedList As New List(Of String)


            ' ====================================================================== QUERY QUICKBOOKS ====================================================================== '
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If


            Dim uIDs As New List(Of String)
            If Not IsNothing(RefNumbers) Then uIDs.AddRange(RefNumbers)
            If Not IsNothing(RefNumber) Then uIDs.Add(RefNumber)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("EstimateQueryRq", "", "", "")
                For Each item As String In uIDs
                    ' The case-sensitivity flag applies to every entry: True writes each value as
                    ' a RefNumberCaseSensitive element and False as RefNumber, so one request
                    ' never mixes the two. For RefNumbers {"100","101"} with the flag True, two
                    ' RefNumberCaseSensitive elements are written.
                    If RefNumberCaseSensitive Then .CreateElement("RefNumberCaseSensitive", item) Else .CreateElement("RefNumber", item)
                Next

                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))

                ' Uses the same enum-to-tag lookup as GetAllEstimate. The paid-status filter goes
                ' into the same request as the reference numbers.
                If PaidStatus <> qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(CInt(PaidStatus)))
                If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("EstimateQueryRq")
            End With

            ' Send request to QuickBooks and receive response
            gResponse = gXmlBuilder.NewSendRequest()

            ' Nullify
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If


            ' ====================================================================== PROCESS RESPONSE ====================================================================== '
            If gResponse = "" Then
                ' No response is bad...
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If


            ' ====================================================================== EXTRACT REQUEST INFO ====================================================================== '
            GetAttributes(TableNameQB)

            ' ====================================================================== PROCESS RESPONSE DATA ====================================================================== '


            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' Returns the shared estimateList field on success, as the other query methods do.
                WalkEstimateQueryRs(estimateList, "", False, False)
                Return estimateList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Estimate table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Estimate)
            End If

        Catch ex As Exception
            ' As in the other methods, an exception becomes an empty list plus an ErrorEvent
            ' rather than propagating.
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try
    End Function
#End Region

End Class
