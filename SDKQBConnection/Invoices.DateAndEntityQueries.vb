REM ReSharper disable once CheckNamespace
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations
Imports SDKDatabase
Imports LSEmailNotification

Partial Public Class Invoices
#Region "Requests"
    ''' <summary>
    ''' Retrieve all Invoice records modified in QuickBooks between the FromModifiedDate and ToModifiedDate
    ''' passed as parameters.
    ''' </summary>
    ''' <param name="FromModifiedDate">From date. This parameter is required.</param>
    ''' <param name="ToModifiedDate">To date. This parameter is required.</param>
    ''' <param name="IncludeLineItems">If true, LineItem aggregates are to be included in the response for each Invoice. This parameter is optional.</param>
    ''' <param name="IncludeLinkedTxns">If true, linked transaction data is to be included in response. This parameter is optional</param>
    ''' <param name="PaidStatus">All. Indicates whether the invoice is paid, unpaid, or either. This parameter is optional.</param>
    ''' <param name="MaxReturned">Maximum number of returned records. This parameter is optional.</param>
    ''' <param name="errorMsg">Custom error message as string to be filled when there is a catched error</param>
    ''' <returns>Return a List with filled Invoice items</returns>
    Public Function GetInvoiceModifiedDateRange(ByVal FromModifiedDate As Date, ByVal ToModifiedDate As Date,
                                        Optional IncludeLineItems As Boolean = False,
                                        Optional IncludeLinkedTxns As Boolean = False,
                                        Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                        Optional MaxReturned As Integer = 0,
                                        Optional ByRef errorMsg As String = "") As List(Of Invoice)
        ' Failures never throw to the caller, and each failure path returns a new empty list, so
        ' an empty result can mean no matches, an error or a cancel. errorMsg is set on errors but
        ' not on cancel. Exceptions thrown by event handlers raised inside this Try are caught
        ' here too, so an ErrorEvent handler that throws gets ErrorEvent raised again from the
        ' Catch.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If
            ' Both values are full DateTime values, so equal values are rejected but the same day
            ' with a later time passes. Example: 1 March 00:00 to 1 March 00:00 fails; 1 March
            ' 00:00 to 1 March 12:00 passes.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Invoice table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Invoice)
            End If

            ' The public field is replaced only after the connection and date checks pass, so on
            ' those early returns it still holds the previous call's list.
            invoiceList = New List(Of Invoice)()
            Dim invoiceLinkedTxnList As New List(Of String)

#Region "Build XML Request"
            RaiseEvent StatusEvent("Querying QuickBooks")

            ' Checked after StatusEvent is raised, so a cancel set before or during that event
            ' stops the call before any request is built. This code never clears gCancel, so while
            ' it stays set every call returns an empty list.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ' A new builder is created for each request, so no elements from an earlier request
            ' carry over into this one.
            gXmlBuilder = New Global.SDKQBConnection.XMLBLDR

            With gXmlBuilder
                .NewClear()
                ' begin construction of the request
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                ' A zero or negative MaxReturned sends no MaxReturned element, so no limit is
                ' requested.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ModifiedDateRangeFilter", "", "", "")
                ' Date.ToString() formats with the current culture and includes the time of day,
                ' so QBFormatDate receives a culture-dependent string with a time part.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString()))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString()))
                .EndAggregate("ModifiedDateRangeFilter")
                ' All sends no PaidStatus element; any other value is mapped to its XML tag
                ' through the PaidStatus enum table.
                If PaidStatus <> qbPaidStatus.All Then
                    Dim QBEnum As Global.Enumerations.QBEnum = gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus)
                    .CreateElement("PaidStatus", QBEnum.GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If
                If IncludeLinkedTxns Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("InvoiceQueryRq")
                ' send the request and get the response from QuickBooks
                gResponse = .NewSendRequest
            End With
            ' A new builder replaces the shared gXmlBuilder after the send, so the request built
            ' above is not left on the shared instance for the next caller.
            gXmlBuilder = New Global.SDKQBConnection.XMLBLDR
#End Region

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' The request has already been sent at this point, so a cancel here discards the
            ' response rather than avoiding the query.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ' An empty response is handled as a failed send; the message uses gError and
            ' gStatusMessage as they stand after the send.
            If (gResponse = "") Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

            ' gStatusCode is read right after this call, so it must stay between the
            ' empty-response check and the status check.
            GetAttributes(TableNameQB)
            ' Only the exact string "0" counts as success; every other code returns an empty list
            ' and raises ErrorEvent.
            If gStatusCode = "0" Then
                ' The public status fields are updated only on success; after any failure they
                ' keep the values from the last successful call.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' WalkInvoiceQueryRs fills invoiceList in place and that same instance is
                ' returned, so the caller's result and the public field are one list until the
                ' next call replaces the field.
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                Return invoiceList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If
        Catch objException As Exception
            ' Only the exception message is kept; the stack trace reaches neither errorMsg nor
            ' ErrorEvent.
            errorMsg = "Invoice table. ErrorExceptionMessage: " + objException.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " + objException.Message)
            Return New List(Of Invoice)
        End Try
    End Function

    ''' <summary>
    ''' Retrieve all Invoice records modified in QuickBooks between the FromTxnDate and ToTxnDate
    ''' passed as parameters.
    ''' </summary>
    ''' <param name="FromTxnDate">From date. This parameter is required.</param>
    ''' <param name="ToTxnDate">To date. This parameter is required.</param>
    ''' <param name="IncludeLineItems">If true, LineItem aggregates are to be included in the response for each Invoice. This parameter is optional.</param>
    ''' <param name="IncludeLinkedTxns">If true, linked transaction data is to be included in response. This parameter is optional</param>
    ''' <param name="PaidStatus">All. Indicates whether the invoice is paid, unpaid, or either. This parameter is optional.</param>
    ''' <param name="MaxReturned">Maximum number of returned records. This parameter is optional.</param>
    ''' <param name="errorMsg">Custom error message as string to be filled when there is a catched error</param>
    ''' <returns>Return a List with filled Invoice items</returns>
    Public Function GetInvoiceTxnDateRange(ByVal FromTxnDate As Date, ByVal ToTxnDate As Date,
                                        Optional IncludeLineItems As Boolean = False,
                                        Optional IncludeLinkedTxns As Boolean = False,
                                        Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                        Optional MaxReturned As Integer = 0,
                                        Optional ByRef errorMsg As String = "") As List(Of Invoice)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If
            ' Same rule as the modified-date range: equal DateTime values are rejected and the
            ' time of day counts.
            If FromTxnDate >= ToTxnDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("Invoice table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of Invoice)
            End If
            invoiceList = New List(Of Invoice)()
            Dim invoiceLinkedTxnList As New List(Of String)

#Region "Build XML Request"
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            gXmlBuilder = New Global.SDKQBConnection.XMLBLDR

            With gXmlBuilder
                .NewClear()
                ' begin construction of the request
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                .CreateElement("FromTxnDate", .QBFormatDate(FromTxnDate.ToString()))
                .CreateElement("ToTxnDate", .QBFormatDate(ToTxnDate.ToString()))
                .EndAggregate("TxnDateRangeFilter")
                If PaidStatus <> qbPaidStatus.All Then
                    Dim QBEnum As Global.Enumerations.QBEnum = gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus)
                    .CreateElement("PaidStatus", QBEnum.GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If
                If IncludeLinkedTxns Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("InvoiceQueryRq")
                ' send the request and get the response from QuickBooks
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New Global.SDKQBConnection.XMLBLDR
#End Region

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            If (gResponse = "") Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkInvoiceQueryRs(invoiceList, "", False, False)
                Return invoiceList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If
        Catch objException As Exception
            errorMsg = "Invoice table. ErrorExceptionMessage: " + objException.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " + objException.Message)
            Return New List(Of Invoice)
        End Try
    End Function

    ''' <summary>
    ''' Retrieve all Invoice records modified according to the TxnDateMacro 
    ''' used as a parameter
    ''' </summary>
    ''' <param name="DateMacro">The TxnDateMacro clause. An enumeration of Enumerations.qbDateMacro. This parameter is required.</param>
    ''' <param name="IncludeLineItems">If true, LineItem aggregates are to be included in the response for each Invoice. This parameter is optional.</param>
    ''' <param name="IncludeLinkedTxns">If true, linked transaction data is to be included in response. This parameter is optional</param>
    ''' <param name="PaidStatus">All. Indicates whether the invoice is paid, unpaid, or either. This parameter is optional.</param>
    ''' <param name="MaxReturned">Maximum number of returned records. This parameter is optional.</param>
    ''' <param name="errorMsg">Custom error message as string to be filled when there is a catched error</param>
    ''' <returns>Return a List with filled Invoice items</returns>
    Public Function GetInvoiceTxnDateMacro(ByVal DateMacro As qbDateMacro,
                                        Optional IncludeLineItems As Boolean = False,
                                        Optional IncludeLinkedTxns As Boolean = False,
                                        Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                        Optional MaxReturned As Integer = 0,
                                        Optional ByRef errorMsg As String = "") As List(Of Invoice)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If

            ' There is no range check in this method because DateMacro alone sets the dates; only
            ' the connection is checked.
            invoiceList = New List(Of Invoice)()
            Dim invoiceLinkedTxnList As New List(Of String)

#Region "Build XML Request"
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            gXmlBuilder = New Global.SDKQBConnection.XMLBLDR

            With gXmlBuilder
                .NewClear()
                ' begin construction of the request
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")

                ' DateMacro has no value that is skipped, so it is always mapped and sent, in
                ' place of From and To dates inside TxnDateRangeFilter.
                Dim QBEnum As Global.Enumerations.QBEnum = gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbDateMacro)
                .CreateElement("DateMacro", QBEnum.GetEnumXMLtagByCode(DateMacro))

                .EndAggregate("TxnDateRangeFilter")
                If PaidStatus <> qbPaidStatus.All Then
                    ' The QBEnum variable from the DateMacro lookup is reused here for the
                    ' PaidStatus table.
                    QBEnum = gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus)
                    .CreateElement("PaidStatus", QBEnum.GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If
                If IncludeLinkedTxns Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("InvoiceQueryRq")
                ' send the request and get the response from QuickBooks
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New Global.SDKQBConnection.XMLBLDR
#End Region

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            If (gResponse = "") Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkInvoiceQueryRs(invoiceList, "", False, False)
                Return invoiceList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If
        Catch objException As Exception
            errorMsg = "Invoice table. ErrorExceptionMessage: " + objException.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " + objException.Message)
            Return New List(Of Invoice)
        End Try
    End Function

    ''' <summary>
    ''' Retrieve Invoice records in QuickBooks by a particular Customer/Job.
    ''' </summary>
    ''' <param name="ListID">This parameter is optional</param>
    ''' <param name="ListIDs">Indicates a collection of ListID values. This parameter is optional</param>
    ''' <param name="IncludeLineItems">If true, LineItem aggregates are to be included in the response for each Invoice.This parameter is optional</param>
    ''' <param name="IncludeLinkedTxns">If true, linked transaction data is to be included in response. This parameter is optional</param>
    ''' <param name="PaidStatus">All. Indicates whether the invoice is paid, unpaid, or either. This parameter is optional</param>
    ''' <param name="MaxReturned">Maximum number of returned records. This parameter is optional.</param>
    ''' <param name="errorMsg">Custom error message as string to be filled when there is a catched error</param>
    ''' <returns>Return a List with filled Invoice items</returns>
    Public Function GetInvoiceByEntityListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing,
                                        Optional IncludeLineItems As Boolean = False,
                                        Optional IncludeLinkedTxns As Boolean = False,
                                        Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                        Optional MaxReturned As Integer = 0,
                                        Optional ByRef errorMsg As String = "") As List(Of Invoice)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If

            invoiceList = New List(Of Invoice)()
            Dim invoiceLinkedTxnList As New List(Of String)

#Region "Build XML Request"
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            Dim Lists As New List(Of String)
            If Not IsNothing(ListIDs) Then
                Lists = New List(Of String)(ListIDs)
            End If
            ' Only Nothing is skipped; an empty string is added and sent as an empty ListID. If
            ' ListID and ListIDs are both Nothing, EntityFilter goes out with no child elements.
            If Not IsNothing(ListID) Then
                Lists.Add(ListID)
            End If

            gXmlBuilder = New Global.SDKQBConnection.XMLBLDR

            With gXmlBuilder
                .NewClear()
                ' begin construction of the request
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' Each entry becomes its own ListID element in list order; duplicates are sent as
                ' given.
                For Each ListIDmember As String In Lists
                    .CreateElement("ListID", ListIDmember)
                Next
                .EndAggregate("EntityFilter")
                If PaidStatus <> qbPaidStatus.All Then
                    Dim QBEnum As Global.Enumerations.QBEnum = gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus)
                    .CreateElement("PaidStatus", QBEnum.GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If
                If IncludeLinkedTxns Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("InvoiceQueryRq")
                ' send the request and get the response from QuickBooks
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New Global.SDKQBConnection.XMLBLDR
#End Region

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            If (gResponse = "") Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkInvoiceQueryRs(invoiceList, "", False, False)
                Return invoiceList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If
        Catch objException As Exception
            errorMsg = "Invoice table. ErrorExceptionMessage: " + objException.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " + objException.Message)
            Return New List(Of Invoice)
        End Try
    End Function

    ''' <summary>
    ''' Retrieve Invoice records in QuickBooks by a particular Customer/Job.
    ''' </summary>
    ''' <param name="FullName">The name of the entity object as it exists in QuickBooks.This parameter is optional</param>
    ''' <param name="FullNames">Indicates a collection of Full Names. All Full Names must be of the same entity type, i.e., Customer or Job. This parameter is optional</param>
    ''' <param name="IncludeLineItems">If true, LineItem aggregates are to be included in the response for each Invoice.This parameter is optional</param>
    ''' <param name="IncludeLinkedTxns">If true, linked transaction data is to be included in response. This parameter is optional</param>
    ''' <param name="PaidStatus">All. Indicates whether the invoice is paid, unpaid, or either. This parameter is optional</param>
    ''' <param name="MaxReturned">Maximum number of returned records. This parameter is optional.</param>
    ''' <param name="errorMsg">Custom error message as string to be filled when there is a catched error</param>
    ''' <returns>Return a List with filled Invoice items</returns>
    Public Function GetInvoiceByEntityFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing,
                                        Optional IncludeLineItems As Boolean = False,
                                        Optional IncludeLinkedTxns As Boolean = False,
                                        Optional PaidStatus As qbPaidStatus = qbPaidStatus.All,
                                        Optional MaxReturned As Integer = 0,
                                        Optional ByRef errorMsg As String = "") As List(Of Invoice)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If

            invoiceList = New List(Of Invoice)()
            Dim invoiceLinkedTxnList As New List(Of String)

#Region "Build XML Request"
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            Dim Lists As New List(Of String)
            If Not IsNothing(FullNames) Then
                Lists = New List(Of String)(FullNames)
            End If
            ' Same rule for names: an empty FullName is still sent, and with both arguments
            ' Nothing the EntityFilter aggregate has no children.
            If Not IsNothing(FullName) Then
                Lists.Add(FullName)
            End If

            gXmlBuilder = New Global.SDKQBConnection.XMLBLDR

            With gXmlBuilder
                .NewClear()
                ' begin construction of the request
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' Each name becomes its own FullName element in list order; duplicates are sent as
                ' given.
                For Each FullNamemember As String In Lists
                    .CreateElement("FullName", FullNamemember)
                Next
                .EndAggregate("EntityFilter")
                If PaidStatus <> qbPaidStatus.All Then
                    Dim QBEnum As Global.Enumerations.QBEnum = gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus)
                    .CreateElement("PaidStatus", QBEnum.GetEnumXMLtagByCode(PaidStatus))
                End If
                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If
                If IncludeLinkedTxns Then
                    .CreateElement("IncludeLinkedTxns", "1")
                End If
                .EndAggregate("InvoiceQueryRq")
                ' send the request and get the response from QuickBooks
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New Global.SDKQBConnection.XMLBLDR
#End Region

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            If (gResponse = "") Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkInvoiceQueryRs(invoiceList, "", False, False)
                Return invoiceList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Invoice table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Invoice)
            End If
        Catch objException As Exception
            errorMsg = "Invoice table. ErrorExceptionMessage: " + objException.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " + objException.Message)
            Return New List(Of Invoice)
        End Try
    End Function
#End Region

#Region "Declarations"

#End Region
End Class
