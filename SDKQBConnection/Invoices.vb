Imports Enumerations
Imports SDKDatabase
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Invoices

#Region "Declaration"

    ''' <summary>
    ''' List of Invoice object
    ''' </summary>
    Public invoiceList As New List(Of Invoice)
    Public invoiceListToUpd As New List(Of Invoice)

    ''' <summary>
    ''' Status of request in QuickBooks[Optional]
    ''' </summary>
    Public StatusCode As String = ""
    ''' <summary>
    ''' Should be ok[Optional]
    ''' </summary>
    Public StatusSeverity As String = ""
    ''' <summary>
    ''' Status message[Optional]
    ''' </summary>
    Public StatusMessage As String = ""
    ''' <summary>
    ''' Name of table in quickbooks
    ''' </summary>
    Public Const TableNameQB As String = "Invoice"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' Name of table in DB
    ''' </summary>
    Public Const TableNameDB As String = "invoice"
    ''' <summary>
    ''' Name of table in enumeration
    ''' </summary>
    Public Const EnumTableName = qbTableName.invoice
    ''' <summary>
    ''' This table allow to do insert
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    ''' <summary>
    ''' This table allow to do update
    ''' </summary>
    Public Const UpdateAllows As Boolean = True
    ''' <summary>
    ''' This table allow to do Delete
    ''' </summary>
    Public Const DeleteAllows As Boolean = True
    ''' <summary>
    ''' This table allow to do full populate rather than partial populate.
    ''' </summary>
    Public Const FullPopulate As Boolean = True
    Private mRecordCount As Integer = 0
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised with "Querying QuickBooks" before each request and with "QuickBooks Queried" after it
    ''' returns.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    ''' <summary>
    ''' Raised when gCancel is set, either before the request is built or after the response
    ''' arrives. The method then returns -1 or an empty list.
    ''' </summary>
    Public Event CancelEvent As CancelEventEventHandler
    ''' <summary>
    ''' The message always starts with "Invoice table". errorMsg is given the same detail.
    ''' </summary>
    Public Event ErrorEvent As ErrorEventEventHandler
#End Region

#Region "Variables"
    Private errorList As New List(Of ErrorClass)
#End Region

#Region "Error"
    Private mResponseQueue As New Queue(Of String)
    Private mInvoiceParsedQueue As New Queue(Of List(Of Invoice))
    ''' <summary>
    ''' Clear all error
    ''' </summary>
    Public Sub ClearErrorList()
        ' A new list is assigned rather than clearing the old one, so a list already obtained from
        ' GetErrorList keeps its items.
        errorList = New List(Of ErrorClass)
    End Sub
    ''' <summary>
    ''' return all error ocurred
    ''' </summary>
    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)
        Get
            ' This returns the live list, not a copy, so changes made by the caller affect this
            ' object's error list.
            Return errorList
        End Get
    End Property
#End Region

#Region "Initial Load Query In QuickBooks"
    ''' <summary>
    ''' Get the number of table records in QuickBooks.
    ''' </summary>
    ''' <param name="MaxReturned">Not used</param>
    ''' <returns></returns>
    Public Function GetInvoiceRecordCount(Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer

        Try
            ' This returns before any request is built, and invoiceList keeps its previous
            ' contents.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                ''Received event after QuickBooks done with request
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return -1
            End If
            ''Clear the list
            invoiceList = New List(Of Invoice)
            Dim itemList As New List(Of String)

            ''Received event after QuickBooks done with request
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Query Data
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("InvoiceQueryRq", "MetaDataOnly", "Start", "")

                ' 2147483647 is Integer.MaxValue, so the count request puts no practical cap on
                ' the number of records.
                .CreateElement("MaxReturned", "2147483647")
                .EndAggregate("InvoiceQueryRq")
                gResponse = gXmlBuilder.NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            ''Received event after QuickBooks done with request
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel set while the request was running discards the response, and -1 is
            ' returned.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If

            ''Parse the Response
            If gResponse = "" Then
                ' An empty response is treated as a failed request. The detail comes from gError
                ' and gStatusMessage, and errorMsg gets the same text as the event.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If

            ''Get status, count, total on response
            GetRecordCountAttributes(TableNameQB)
            ' The parsed count is also stored in gtotalRecord. If gRetCount is not an integer, the
            ' call falls through and returns -1, the same value used for every failure.
            If Integer.TryParse(gRetCount, gtotalRecord) = True Then
                Return Integer.Parse(gRetCount)
            End If

            Return -1

        Catch ex As Exception
            ' The exception is not rethrown. The caller sees -1 plus errorMsg and the ErrorEvent.
            errorMsg = "Invoice table. ErrorExceptionMessage: " & ex.Message
            ''Received event after QuickBooks done with request
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Get ALL table record in QuickBooks in real time.
    ''' </summary>
    ''' <param name="errorMsg">Error occur</param>
    ''' <returns></returns>
    Public Function GetAllInvoice(Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False,
                                  Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Invoice)
        Try
            ' With no connection this returns a new empty list, and invoiceList keeps its previous
            ' contents.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                ''Received event after QuickBooks done with request
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If
            ''Clear the list
            invoiceList = New List(Of Invoice)
            Dim itemList As New List(Of String)

            ''Received event after QuickBooks done with request
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Query Data
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                ' A zero or negative MaxReturned writes no MaxReturned element, so the request is
                ' not capped by this method.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                ' qbPaidStatus.All writes no PaidStatus element, so paid and unpaid invoices are
                ' both included. Any other value is sent as its XML tag.
                If Not PaidStatus = qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("InvoiceQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            ''Received event after QuickBooks done with request
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' The cancel flag is checked again after the request returns. A cancel set while the
            ' request was running discards the response, and an empty list is returned.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ''Parse the Response
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Invoice)
            End If

            ''Get status, count, total on response
            ''Even though parsing function can get all attribute of table listed in QuickBooks
            ''recursive =0, only "table" name is enough, and no need to put IteratorID and IteratorRemainingCount
            ''IteratorID=string unique, IteratorRemainingCount = ensure still have remaining rows, recursive to run parse function until 0
            GetAttributes(TableNameQB)
            ' Only status code "0" counts as success. The Me.Status fields are updated only on
            ' this path, so after a failure they still hold the previous successful values.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage

                WalkInvoiceQueryRs(invoiceList, "", False, False)
                ' This returns the invoiceList field itself. The next query assigns a new list to
                ' the field instead of clearing it, so a list returned earlier keeps its contents.
                Return invoiceList

            End If
            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            ' This is reached when a response arrived but its status code was not "0".
            RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
            Return New List(Of Invoice)
        Catch ex As Exception
            errorMsg = "Invoice table. ErrorExceptionMessage: " & ex.Message
            ''Received event after QuickBooks done with request
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Invoice)
        End Try
    End Function


    ''' <summary>
    ''' Query the specific table based on this list which had been captured.
    ''' </summary>
    ''' <param name="TxnID">Put tx id in this parameter if only need to query only 1 txdid value</param>
    ''' <param name="TxnIDs">Put list of txid in this parameter if need to query a list of txn id</param>
    ''' <param name="MaxReturned">Maximum number of records returned; 0 for no limit</param>
    ''' <param name="errorMsg">Error occur</param>
    ''' <returns></returns>
    Public Function GetInvoiceByTxnIDs(ByVal TxnID As String, Optional TxnIDs As List(Of String) = Nothing,
                                       Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False,
                                       Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Invoice)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                ''Received event after QuickBooks done with request
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If
            ''Clear the list
            invoiceList = New List(Of Invoice)
            Dim itemList As New List(Of String)

            ''Received event after QuickBooks done with request
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Query Data
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ''start of request list value
            Dim ListValue As New List(Of String)
            If Not IsNothing(TxnIDs) Then
                ' ListValue is a copy of the caller's TxnIDs list, so the TxnID added below does
                ' not change the list the caller passed in.
                ListValue = New List(Of String)(TxnIDs)
            End If
            ' Only Nothing is skipped. An empty string is still sent as a TxnID element. When both
            ' arguments are Nothing, no TxnID element is written at all.
            If Not IsNothing(TxnID) Then
                ListValue.Add(TxnID)
            End If

            ' The same builder global is used by every query method, so two of these calls must
            ' not run at the same time.
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                ''start
                For Each Item As String In ListValue
                    ' One TxnID element is written per id, in list order, before MaxReturned and
                    ' the Include flags.
                    .CreateElement("TxnID", Item)
                Next

                ''end
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("InvoiceQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            ''Received event after QuickBooks done with request
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ''Parse the Response
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Invoice)
            End If

            ''Get status, count, total on response
            ''Even though parsing function can get all attribute of table listed in QuickBooks
            ''recursive =0, only "table" name is enough, and no need to put IteratorID and IteratorRemainingCount
            ''IteratorID=string unique, IteratorRemainingCount = ensure still have remaining rows, recursive to run parse function until 0
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                Return invoiceList
            End If
            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
            Return New List(Of Invoice)
        Catch ex As Exception
            errorMsg = "Invoice table. ErrorExceptionMessage: " & ex.Message
            ''Received event after QuickBooks done with request
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Invoice)
        End Try
    End Function
    ''' <summary>
    ''' Query the specific table based on this list which had been captured.
    ''' </summary>
    ''' <param name="RefNumber">Put ref number in this parameter if only need to query only 1 ref number value</param>
    ''' <param name="RefNumbers">Put list of ref number in this parameter if need to query a list of ref number</param>
    ''' <param name="RefNumberCaseSensitive">Match the ref numbers case sensitively</param>
    ''' <param name="MaxReturned">Maximum number of records returned; 0 for no limit</param>
    ''' <param name="errorMsg">Error occur</param>
    ''' <returns></returns>
    Public Function GetInvoiceByRefNumbers(ByVal RefNumber As String, Optional RefNumbers As List(Of String) = Nothing, Optional RefNumberCaseSensitive As Boolean = False,
                                           Optional IncludeLineItems As Boolean = False, Optional IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                            Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Invoice)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                ''Received event after QuickBooks done with request
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If
            ''Clear the list
            invoiceList = New List(Of Invoice)
            Dim itemList As New List(Of String)

            ''Received event after QuickBooks done with request
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Query Data
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If
            ''start of request list value
            Dim ListValue As New List(Of String)
            If Not IsNothing(RefNumbers) Then
                ' ListValue is a copy of the caller's RefNumbers list, so the RefNumber added
                ' below does not change the list the caller passed in.
                ListValue = New List(Of String)(RefNumbers)
            End If
            ' Only Nothing is skipped. An empty string is still sent as a RefNumber. When both
            ' arguments are Nothing, no ref number element is written.
            If Not IsNothing(RefNumber) Then
                ListValue.Add(RefNumber)

            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                ''start
                For Each Item As String In ListValue

                    ' The flag chooses one element name for every item, so a single call cannot
                    ' mix case-sensitive and case-insensitive ref numbers.
                    If RefNumberCaseSensitive Then
                        .CreateElement("RefNumberCaseSensitive", Item)
                    Else
                        .CreateElement("RefNumber", Item)
                    End If

                Next
                ''end
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                If Not PaidStatus = qbPaidStatus.All Then
                    .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")
                .EndAggregate("InvoiceQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR
            ''Received event after QuickBooks done with request
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ''Parse the Response
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Invoice)
            End If

            ''Get status, count, total on response
            ''Even though parsing function can get all attribute of table listed in QuickBooks
            ''recursive =0, only "table" name is enough, and no need to put IteratorID and IteratorRemainingCount
            ''IteratorID=string unique, IteratorRemainingCount = ensure still have remaining rows, recursive to run parse function until 0
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                Return invoiceList
            End If
            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
            Return New List(Of Invoice)
        Catch ex As Exception
            errorMsg = "Invoice table. ErrorExceptionMessage: " & ex.Message
            ''Received event after QuickBooks done with request
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Invoice)
        End Try
    End Function

#End Region


End Class
