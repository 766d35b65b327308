' Queries QuickBooks for sales orders and turns the replies into SalesOrder lists, or reports how
' many sales orders exist. Every query method runs the same sequence: check gConnected, reset
' salesOrderList, raise StatusEvent, build a SalesOrderQueryRq in the shared gXmlBuilder, send it,
' check gCancel and the response, then read the status globals and walk the reply into
' salesOrderList. The request, the reply and the error text pass through globals (gXmlBuilder,
' gResponse, gError, gStatusCode and related), so two queries must not run at the same time. On
' failure a method sets the ByRef errorMsg, raises ErrorEvent and returns -1 or an empty list;
' exceptions are caught inside each method.
Imports System.Runtime.InteropServices

Partial Public Class SalesOrders
  ''' <summary>
  ''' Each query method replaces this list at its start, and WalkSalesOrderQueryRs fills it. The
  ''' list a query method returns is this same instance, so the caller's result and this field share
  ''' one list until the next query replaces it.
  ''' </summary>
  Public salesOrderList As New List(Of SalesOrder)
  Public salesOrderListToUpd As New List(Of SalesOrder)
  ''' <summary>
  ''' These three fields are copied from the global status only when a query's status code is "0".
  ''' After a failed query they still hold the values from the last successful one.
  ''' </summary>
  Public StatusCode As String = ""
  Public StatusSeverity As String = ""
  Public StatusMessage As String = ""

  ''' <summary>
  ''' TableNameQB is used to build request element names, for example "SalesOrder" + "QueryRq" gives
  ''' "SalesOrderQueryRq". It also prefixes every ErrorEvent message.
  ''' </summary>
  Public Const TableNameQB As String = "SalesOrder"
  ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
  Private mRefreshing As Boolean = False
  Public Const TableNameDB As String = "salesorder"

  Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.SalesOrder
  Public Const InsertAllows As Boolean = True
  Public Const UpdateAllows As Boolean = True
  Public Const DeleteAllows As Boolean = True
  Public Const FullPopulate As Boolean = True

  Dim mRecordCount As Integer = 0
  Public Event StatusEvent As StatusEventEventHandler
  Public Event RecordEvent As RecordEventEventHandler
  Public Event CancelEvent As CancelEventEventHandler
  Public Event ErrorEvent As ErrorEventEventHandler

  Private errorList As New List(Of ErrorClass)
  Private mResponseQueue As New Queue(Of String)
  Private mSalesOrderParsedQueue As New Queue(Of List(Of SalesOrder))

  Public Sub ClearErrorList()
    ' A new list is assigned here rather than clearing the old one. A list obtained earlier from
    ' GetErrorList therefore keeps its old entries.
    errorList = New List(Of ErrorClass)
  End Sub
  Public ReadOnly Property GetErrorList As List(Of ErrorClass)
    Get
      Return errorList
    End Get
  End Property


  ''' <summary>
  ''' Returns the count that QuickBooks reports for the query, -1 on any failure, and also stores
  ''' the count in the global gtotalRecord. MaxReturned is fixed at 2147483647, which is
  ''' Integer.MaxValue, so the limit does not cut the count short.
  ''' </summary>
  Public Function GetSalesOrderRecordCount(Optional MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer
    Try
      If gConnected = False Then
        errorMsg = "No QuickBooks connection was found"
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: No QuickBooks connection was found")
        Return -1
      End If
      salesOrderList = New List(Of SalesOrder)
      Dim ErrList As New List(Of String)

      RaiseEvent StatusEvent("Querying QuickBooks")
      ' gCancel is checked before the request is sent and again after it. A cancel raises
      ' CancelEvent and returns the same failure value as an error, without raising ErrorEvent.
      If gCancel Then RaiseEvent CancelEvent() : Return -1

      gXmlBuilder = New XMLBLDR
      With gXmlBuilder
        .NewClear()

        'Aggregate - start 'SalesOrderQueryRq
        .OpenAggregateOnly(TableNameQB + "QueryRq", "MetaDataOnly", "Start", "")

        'Element - 'MaxReturned
        .CreateElement("MaxReturned", "2147483647")

        'Aggregate - end 'SalesOrderQueryRq
        .EndAggregate(TableNameQB + "QueryRq")
        'Send the request to Quickbooks
        gResponse = gXmlBuilder.NewSendRequest()
      End With

      ' The builder is replaced right after sending. The reply is already held in gResponse, so
      ' nothing below reads the builder again.
      gXmlBuilder = New XMLBLDR


      RaiseEvent StatusEvent("QuickBooks Queried")
      If gCancel Then RaiseEvent CancelEvent() : Return -1

      ' An empty gResponse means the send failed. The error text is built from the globals gError
      ' and gStatusMessage rather than from the reply.
      If gResponse = "" Then
        errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
        Return -1
      End If


      GetRecordCountAttributes(TableNameQB)

      ' TryParse both validates gRetCount and stores it into gtotalRecord; the Parse call then
      ' returns the same number. For example, gRetCount "42" sets gtotalRecord to 42 and returns
      ' 42, while a non-numeric value falls through and returns -1.
      If Integer.TryParse(gRetCount, gtotalRecord) Then
        Return Integer.Parse(gRetCount)
      End If

      Return -1

    Catch ex As Exception
      errorMsg = TableNameQB + " table. ErrorExceptionMessage: " + ex.Message
      RaiseEvent ErrorEvent(TableNameQB + " table. ErrorExceptionMessage: " + ex.Message)
      Return -1
    End Try
  End Function

  ''' <summary>
  ''' Fetches every sales order, optionally filtered by paid status and capped by MaxReturned. With
  ''' the defaults, the request holds only the empty query aggregate.
  ''' </summary>
  Public Function GetAllSalesOrder(Optional IncludeLineItems As Boolean = False,
                                   Optional IncludeLinkedTxns As Boolean = False,
                                   Optional PaidStatus As Enumerations.qbPaidStatus = Enumerations.qbPaidStatus.All,
                                   Optional MaxReturned As Integer = 0,
                                   Optional ByRef errorMsg As String = "") As List(Of SalesOrder)
    Try
      If gConnected = False Then
        errorMsg = "No QuickBooks connection was found"
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: No QuickBooks connection was found")
        Return New List(Of SalesOrder)
      End If
      salesOrderList = New List(Of SalesOrder)
      Dim ErrList As New List(Of String)

      RaiseEvent StatusEvent("Querying QuickBooks")
      ' On a cancel, a fresh empty list is returned and salesOrderList stays the empty list
      ' created just above.
      If gCancel Then RaiseEvent CancelEvent() : Return New List(Of SalesOrder)

      gXmlBuilder = New XMLBLDR
      With gXmlBuilder
        .NewClear()

        'Aggregate - start 'SalesOrderQueryRq
        .OpenAggregateOnly(TableNameQB + "QueryRq", "", "", "")

        'Element - 'MaxReturned
        If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
        'Element - 'PaidStatus
        If PaidStatus <> Enumerations.qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
        'Element - 'IncludeLineItems
        If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
        'Element - 'IncludeLinkedTxns
        If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

        'Aggregate - end 'SalesOrderQueryRq
        .EndAggregate(TableNameQB + "QueryRq")
        'Send the request to Quickbooks
        gResponse = .NewSendRequest()
      End With

      gXmlBuilder = New XMLBLDR


      RaiseEvent StatusEvent("QuickBooks Queried")
      If gCancel Then RaiseEvent CancelEvent() : Return New List(Of SalesOrder)

      If gResponse = "" Then
        errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
        Return New List(Of SalesOrder)
      End If


      ' GetAttributes reads the reply's status into the globals checked below. Only status code
      ' "0" counts as success, and the walk runs only in that case.
      GetAttributes(TableNameQB)
      If gStatusCode = "0" Then
        StatusCode = gStatusCode
        StatusSeverity = gStatusSeverity
        StatusMessage = gStatusMessage
        ' Parses the reply in gResponse and appends the sales orders to salesOrderList, which is
        ' then returned as is.
        WalkSalesOrderQueryRs(salesOrderList, "", False, False)
        Return salesOrderList
      Else

        errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
        Return New List(Of SalesOrder)
      End If


    Catch ex As Exception
      errorMsg = TableNameQB + " table. ErrorExceptionMessage: " + ex.Message
      RaiseEvent ErrorEvent(TableNameQB + " table. ErrorExceptionMessage: " + ex.Message)
      Return New List(Of SalesOrder)
    End Try
  End Function

  ''' <summary>
  ''' Fetches sales orders by TxnID. The single TxnID and the optional TxnIDs list are combined into
  ''' one set of TxnID elements.
  ''' </summary>
  Public Function GetSalesOrderByTxnIDs(TxnID As String,
                                        Optional TxnIDs As List(Of String) = Nothing,
                                        Optional IncludeLineItems As Boolean = False,
                                        Optional IncludeLinkedTxns As Boolean = False,
                                        Optional MaxReturned As Integer = 0,
                                        Optional ByRef errorMsg As String = "") As List(Of SalesOrder)
    Try
      If gConnected = False Then
        errorMsg = "No QuickBooks connection was found"
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: No QuickBooks connection was found")
        Return New List(Of SalesOrder)
      End If
      salesOrderList = New List(Of SalesOrder)
      Dim ErrList As New List(Of String)


      RaiseEvent StatusEvent("Querying QuickBooks")
      If gCancel Then RaiseEvent CancelEvent() : Return New List(Of SalesOrder)

      Dim TxnIDList As New List(Of String)
      ' A copy of the caller's TxnIDs list is used, and the single TxnID is added after it. If
      ' both are Nothing, no TxnID element is written.
      If Not IsNothing(TxnIDs) Then TxnIDList = New List(Of String)(TxnIDs)
      ' Because the copy is made first, adding TxnID does not change the caller's list. For
      ' example, TxnIDs {"A","B"} with TxnID "C" writes the elements A, B, C in that order.
      If Not IsNothing(TxnID) Then TxnIDList.Add(TxnID)

      gXmlBuilder = New XMLBLDR
      With gXmlBuilder
        .NewClear()

        'Aggregate - start ''SalesOrderQueryRq''
        .OpenAggregateOnly(TableNameQB + "QueryRq", "", "", "")

        'List - begin 'txnid(s)
        For Each itm As String In TxnIDList
          'Element - 'TxnID
          .CreateElement("TxnID", itm)
        Next
        'List - end 'txnid(s)

        'Element - 'MaxReturned
        If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
        'Element - 'IncludeLineItems
        If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
        'Element - 'IncludeLinkedTxns
        If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

        'Aggregate - end ''SalesOrderQueryRq''
        .EndAggregate(TableNameQB + "QueryRq")
        'Send the request to Quickbooks
        gResponse = .NewSendRequest()
      End With

      gXmlBuilder = New XMLBLDR


      RaiseEvent StatusEvent("QuickBooks Queried")
      If gCancel Then RaiseEvent CancelEvent() : Return New List(Of SalesOrder)

      If gResponse = "" Then
        errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
        Return New List(Of SalesOrder)
      End If


      GetAttributes(TableNameQB)
      If gStatusCode = "0" Then
        StatusCode = gStatusCode
        StatusSeverity = gStatusSeverity
        StatusMessage = gStatusMessage
        WalkSalesOrderQueryRs(salesOrderList, "", False, False)
        Return salesOrderList
      Else
        errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
        Return New List(Of SalesOrder)
      End If


    Catch ex As Exception
      errorMsg = TableNameQB + " table. ErrorExceptionMessage: " + ex.Message
      RaiseEvent ErrorEvent(TableNameQB + " table. ErrorExceptionMessage: " + ex.Message)
      Return New List(Of SalesOrder)
    End Try
  End Function

  ''' <summary>
  ''' Fetches sales orders by reference number. It works like the TxnID lookup, but adds a
  ''' case-sensitivity switch and a paid status filter.
  ''' </summary>
  Public Function GetSalesOrderByRefNumbers(RefNumber As String,
                                            Optional RefNumbers As List(Of String) = Nothing,
                                            Optional RefNumberCaseSensitive As Boolean = False,
                                            Optional IncludeLineItems As Boolean = False,
                                            Optional IncludeLinkedTxns As Boolean = False,
                                            Optional PaidStatus As Enumerations.qbPaidStatus = Enumerations.qbPaidStatus.All,
                                            Optional MaxReturned As Integer = 0,
                                            Optional ByRef errorMsg As String = "") As List(Of SalesOrder)
    Try
      If gConnected = False Then
        errorMsg = "No QuickBooks connection was found"
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: No QuickBooks connection was found")
        Return New List(Of SalesOrder)
      End If
      salesOrderList = New List(Of SalesOrder)
      Dim ErrList As New List(Of String)


      RaiseEvent StatusEvent("Querying QuickBooks")
      If gCancel Then RaiseEvent CancelEvent() : Return New List(Of SalesOrder)

      Dim RefNumberList As New List(Of String)
      ' A copy of the caller's RefNumbers list is used, and the single RefNumber is added after
      ' it. If both are Nothing, no RefNumber element is written.
      If Not IsNothing(RefNumbers) Then RefNumberList = New List(Of String)(RefNumbers)
      ' The single RefNumber is appended after the caller's list. For example, RefNumbers {"100"}
      ' with RefNumber "101" writes the entries 100, 101.
      If Not IsNothing(RefNumber) Then RefNumberList.Add(RefNumber)

      gXmlBuilder = New XMLBLDR
      With gXmlBuilder
        .NewClear()

        'Aggregate - start ''SalesOrderQueryRq''
        .OpenAggregateOnly(TableNameQB + "QueryRq", "", "", "")

        'List - begin 'refnum(s)
        For Each itm As String In RefNumberList
          ' The switch applies to the whole list: every entry is written as RefNumberCaseSensitive
          ' or every entry as RefNumber, never a mix.
          If RefNumberCaseSensitive Then
            'Element - 'refnumcase(s) QB has a limit of 15 entries
            .CreateElement("RefNumberCaseSensitive", itm)
          Else
            'Element - 'refnum(s) QB has a limit of 15 entries
            .CreateElement("RefNumber", itm)
          End If
        Next
        'List - end 'refnum(s)

        'Element - 'MaxReturned
        If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
        'Element - 'PaidStatus
        If PaidStatus <> Enumerations.qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
        'Element - 'IncludeLineItems
        If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
        'Element - 'IncludeLinkedTxns
        If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

        'Aggregate - end ''SalesOrderQueryRq''
        .EndAggregate(TableNameQB + "QueryRq")
        'Send the request to Quickbooks
        gResponse = .NewSendRequest()
      End With

      gXmlBuilder = New XMLBLDR


      RaiseEvent StatusEvent("QuickBooks Queried")
      If gCancel Then RaiseEvent CancelEvent() : Return New List(Of SalesOrder)

      If gResponse = "" Then
        errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
        Return New List(Of SalesOrder)
      End If


      GetAttributes(TableNameQB)
      ' Status handling matches the other queries. The Status fields are updated and the reply is
      ' walked only on code "0"; any other code returns an empty list with errorMsg set.
      If gStatusCode = "0" Then
        StatusCode = gStatusCode
        StatusSeverity = gStatusSeverity
        StatusMessage = gStatusMessage
        WalkSalesOrderQueryRs(salesOrderList, "", False, False)
        Return salesOrderList
      Else

        errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
        RaiseEvent ErrorEvent(TableNameQB + " table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
        Return New List(Of SalesOrder)
      End If


    Catch ex As Exception
      errorMsg = TableNameQB + " table. ErrorExceptionMessage: " + ex.Message
      RaiseEvent ErrorEvent(TableNameQB + " table. ErrorExceptionMessage: " + ex.Message)
      Return New List(Of SalesOrder)
    End Try
  End Function

End Class
