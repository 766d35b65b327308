' Queries QuickBooks invoices by account name, by reference number match or by reference number
' range, and deletes one invoice by transaction ID. Each query checks the shared connection flag,
' builds an InvoiceQueryRq with the shared XML builder, sends it, replaces the builder, then has
' GetAttributes load the response status into globals before WalkInvoiceQueryRs fills invoiceList.
' Request text, response, status and cancel flag all live in shared globals such as gResponse,
' gStatusCode, gStatusMessage, gError and gCancel, so two calls running at once would share them.
' Failures are reported by setting errorMsg, raising ErrorEvent and returning an empty list or
' False.
Imports System.Runtime.InteropServices


Partial Public Class Invoices


#Region "Public Objects and Variables"

#End Region

#Region "Public Constants"

#End Region

#Region "Delegates"

#End Region

#Region "Public Methods"

  ''' <summary>
  ''' Returns invoices filtered by an AccountFilter whose FullNameWithChildren is the given name; an
  ''' empty result can mean either no match or a failure, so callers should check errorMsg to tell
  ''' them apart.
  ''' </summary>
  Public Function GetInvoiceByAccountFullNameWithChildren(ByVal FullNameWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional PaidStatus As Enumerations.qbPaidStatus = Enumerations.qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Invoice)
    Try

      If gConnected = False Then
        errorMsg = "No QuickBooks connection was found"
        RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
        Return New List(Of Invoice)
      End If

      ' Reset before the query because WalkInvoiceQueryRs adds parsed invoices to this list;
      ' without it results from an earlier call would be mixed in.
      Me.invoiceList = New List(Of Invoice)

      Dim AttributesList As New List(Of String) 'This list will contain all Header Attributes from QuickBooks Response


      RaiseEvent StatusEvent("Querying QuickBooks")


      ' gCancel is a shared flag, checked here before anything is sent and again after the
      ' response arrives.
      If gCancel = True Then
        RaiseEvent CancelEvent()
        Return New List(Of Invoice)
      End If

      'Create the XML string to send the Request


      gXmlBuilder = New XMLBuilder.XMLBLDR

      With gXmlBuilder
        ' Clears any text left in the builder so the request starts with InvoiceQueryRq.
        .NewClear()

        .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
        ' For example MaxReturned 25 writes a MaxReturned element of 25, while 0 or a negative
        ' value writes nothing and no limit is sent.
        If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))


        .OpenAggregateOnly("AccountFilter", "", "", "")
        .CreateElement("FullNameWithChildren", FullNameWithChildren)
        .EndAggregate("AccountFilter")


        ' PaidStatus is sent only when narrowed from All; its integer code is looked up in the
        ' qbPaidStatus enum table to get the XML tag text.
        If PaidStatus <> Enumerations.qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(CInt(PaidStatus)))
        ' These flags are written as "1" only when True; False leaves the element out entirely.
        If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")  'Optional Boolean
        If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")  'Optional Boolean


        .EndAggregate("InvoiceQueryRq")

        ' The raw response is kept in gResponse; an empty string here is what later signals a
        ' failed send.
        gResponse = .NewSendRequest

      End With


      ' A fresh builder after sending keeps the next request from reusing this one's content.
      gXmlBuilder = New XMLBuilder.XMLBLDR

      RaiseEvent StatusEvent("QuickBooks Queried")
      'QuickBooks Query has been issued and a response should have been received

      If gCancel = True Then
        RaiseEvent CancelEvent()
        Return New List(Of Invoice)
      End If

      ' With no response there is nothing to parse, so the error details come from gError and
      ' gStatusMessage set during the send.
      If gResponse = "" Then
        errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
        RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
        Return New List(Of Invoice)
      End If

      ' Must run before the status check because it fills gStatusCode and gStatusMessage from the
      ' response.
      GetAttributes(TableNameQB)  'GetAttributes will clear gResponse and StoreAttribute will fill gstatuscode and gstatusseverity

      ' The status code is compared as the string "0"; any other code, including non-zero
      ' informational ones, takes the error branch.
      If gStatusCode = "0" Then

        ' Copied to instance properties so the caller can read the outcome after the globals are
        ' overwritten by the next request.
        Me.StatusCode = gStatusCode
        Me.StatusSeverity = gStatusSeverity
        Me.StatusMessage = gStatusMessage

        WalkInvoiceQueryRs(invoiceList, "", False, False)

        ' The returned list is the same object as Me.invoiceList; a later call assigns a new list,
        ' so this one is left unchanged.
        Return invoiceList
      Else
        errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
        RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
        Return New List(Of Invoice)
      End If


    Catch ex As Exception
      ' Any exception while building, sending or parsing ends in an empty list instead of
      ' propagating to the caller.
      errorMsg = "Invoice table. ErrorExceptionMessage: " & ex.Message
      RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
      Return New List(Of Invoice)
    End Try

  End Function
  ''' <summary>
  ''' Returns invoices whose RefNumber matches according to MatchCriterion; the flow is identical to
  ''' the account query, only the filter aggregate differs.
  ''' </summary>
  Public Function GetInvoiceByRefNumberMatch(ByVal RefNumber As String, ByVal MatchCriterion As Enumerations.qbMatchCriterion, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional PaidStatus As Enumerations.qbPaidStatus = Enumerations.qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Invoice)
    Try

      If gConnected = False Then
        errorMsg = "No QuickBooks connection was found"
        RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
        Return New List(Of Invoice)
      End If

      ' Cleared so only this query's invoices are collected.
      Me.invoiceList = New List(Of Invoice)

      Dim AttributesList As New List(Of String) 'This list will contain all Header Attributes from QuickBooks Response


      RaiseEvent StatusEvent("Querying QuickBooks")


      If gCancel = True Then
        RaiseEvent CancelEvent()
        Return New List(Of Invoice)
      End If

      'Create the XML string to send the Request


      gXmlBuilder = New XMLBuilder.XMLBLDR

      With gXmlBuilder
        .NewClear()

        .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
        If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))

        .OpenAggregateOnly("RefNumberFilter", "", "", "")
        ' MatchCriterion is required inside RefNumberFilter, so it is always written, converted
        ' from its integer code through the qbMatchCriterion enum table.
        .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbMatchCriterion).GetEnumXMLtagByCode(CInt(MatchCriterion))) 'required Enum
        .CreateElement("RefNumber", RefNumber)
        .EndAggregate("RefNumberFilter")


        If PaidStatus <> Enumerations.qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(CInt(PaidStatus)))
        If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")  'Optional Boolean
        If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")  'Optional Boolean


        .EndAggregate("InvoiceQueryRq")

        ' Response stored in the shared gResponse for GetAttributes to read.
        gResponse = .NewSendRequest
      End With


      gXmlBuilder = New XMLBuilder.XMLBLDR

      RaiseEvent StatusEvent("QuickBooks Queried")
      'QuickBooks Query has been issued and a response should have been received

      If gCancel = True Then
        RaiseEvent CancelEvent()
        Return New List(Of Invoice)
      End If

      ' An empty response means the send failed before any status was returned.
      If gResponse = "" Then
        errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
        RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
        Return New List(Of Invoice)
      End If

      GetAttributes(TableNameQB)  'GetAttributes will clear gResponse and StoreAttribute will fill gstatuscode and gstatusseverity

      ' Only status "0" leads to parsing; everything else is reported as an error.
      If gStatusCode = "0" Then

        Me.StatusCode = gStatusCode
        Me.StatusSeverity = gStatusSeverity
        Me.StatusMessage = gStatusMessage

        WalkInvoiceQueryRs(invoiceList, "", False, False)

        ' Same object as Me.invoiceList, filled by WalkInvoiceQueryRs.
        Return invoiceList
      Else
        errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
        RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
        Return New List(Of Invoice)
      End If


    Catch ex As Exception
      errorMsg = "Invoice table. ErrorExceptionMessage: " & ex.Message
      RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
      Return New List(Of Invoice)
    End Try

  End Function
  ''' <summary>
  ''' Returns invoices whose RefNumber lies between FromRefNumber and ToRefNumber, using
  ''' RefNumberRangeFilter in place of the match filter.
  ''' </summary>
  Public Function GetInvoiceByRefNumberRange(ByVal FromRefNumber As String, ByVal ToRefNumber As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional PaidStatus As Enumerations.qbPaidStatus = Enumerations.qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Invoice)
    Try

      If gConnected = False Then
        errorMsg = "No QuickBooks connection was found"
        RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
        Return New List(Of Invoice)
      End If

      Me.invoiceList = New List(Of Invoice)

      Dim AttributesList As New List(Of String) 'This list will contain all Header Attributes from QuickBooks Response


      RaiseEvent StatusEvent("Querying QuickBooks")


      If gCancel = True Then
        RaiseEvent CancelEvent()
        Return New List(Of Invoice)
      End If

      'Create the XML string to send the Request
      gXmlBuilder = New XMLBuilder.XMLBLDR

      With gXmlBuilder
        .NewClear()

        .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
        If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))

        .OpenAggregateOnly("RefNumberRangeFilter", "", "", "")
        ' Both bounds are always written, even when an empty string is passed.
        .CreateElement("FromRefNumber", FromRefNumber)  'Optional String
        .CreateElement("ToRefNumber", ToRefNumber)  'Optional String
        .EndAggregate("RefNumberRangeFilter")


        If PaidStatus <> Enumerations.qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(CInt(PaidStatus)))
        If IncludeLineItems = True Then .CreateElement("IncludeLineItems", "1")  'Optional Boolean
        If IncludeLinkedTxns = True Then .CreateElement("IncludeLinkedTxns", "1")  'Optional Boolean


        .EndAggregate("InvoiceQueryRq")

        ' The response text goes to gResponse for GetAttributes and WalkInvoiceQueryRs.
        gResponse = .NewSendRequest
      End With


      gXmlBuilder = New XMLBuilder.XMLBLDR

      RaiseEvent StatusEvent("QuickBooks Queried")
      'QuickBooks Query has been issued and a response should have been received

      If gCancel = True Then
        RaiseEvent CancelEvent()
        Return New List(Of Invoice)
      End If

      ' No response text means no status to check, so the method stops here.
      If gResponse = "" Then
        errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
        RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
        Return New List(Of Invoice)
      End If

      GetAttributes(TableNameQB)  'GetAttributes will clear gResponse and StoreAttribute will fill gstatuscode and gstatusseverity

      ' A zero status is the only case that parses and returns invoices.
      If gStatusCode = "0" Then

        Me.StatusCode = gStatusCode
        Me.StatusSeverity = gStatusSeverity
        Me.StatusMessage = gStatusMessage

        WalkInvoiceQueryRs(invoiceList, "", False, False)

        Return invoiceList
      Else
        errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
        RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
        Return New List(Of Invoice)
      End If


    Catch ex As Exception
      errorMsg = "Invoice table. ErrorExceptionMessage: " & ex.Message
      RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
      Return New List(Of Invoice)
    End Try

  End Function

#End Region

#Region "Delete Method"
  ''' <summary>
  ''' Deletes the invoice with the given TxnID and returns True only when the delete call set no
  ''' error and the response status code is "0".
  ''' </summary>
  Public Function DeleteInvoiceFromQuickBooksByTxnID(ByVal TxnID As String, Optional ByRef errorMsg As String = "") As Boolean
    Try
      If gConnected = False Then
        errorMsg = "No QuickBooks connection was found"
        RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
        Return False
      End If

      ' Cleared first so a leftover error from an earlier request is not mistaken for a failure of
      ' this delete.
      gError = ""

      'Call the delete method
      DeleteTxnRecordFromQB(TxnID, TableNameQB)


      ' A non-empty gError after the delete call means the request itself failed.
      If gError <> "" Then
        errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
        RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
        Return False
      End If

      ' gResponseQBError carries an error taken from the QuickBooks response, checked separately
      ' from gError.
      If gResponseQBError <> "" Then
        errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
        RaiseEvent ErrorEvent("Invoice table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
        Return False
      End If


      ' Status "0" is the only success case.
      If gStatusCode = "0" Then
        ' this means the record was successfully deleted
        RaiseEvent StatusEvent("Record deleted.TxnID: " & TxnID)
        Return True
      Else
        ' Any other status code is reported with the status message and yields False.
        errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
        RaiseEvent ErrorEvent("Invoice table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
        Return False
      End If

    Catch ex As Exception
      ' Exceptions are turned into a False result with the message in errorMsg.
      errorMsg = "Invoice table. ErrorExceptionMessage: " & ex.Message
      RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
      Return False
    End Try

  End Function
#End Region

End Class
