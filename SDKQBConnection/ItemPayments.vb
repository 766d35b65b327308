Partial Public Class ItemPayments
    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)
        Get
            ' This returns the live list, so callers that modify it change this instance's errors.
            Return Me.errorList
        End Get
    End Property


    Public Const TableNameQB As String = "ItemPayment"
    Public Const TableNameDB As String = "itempayment"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.ItemPayment


    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    'interface
    Private mRecordCount As Integer = 0
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in append mode.
    Private mRefreshing As Boolean = False

    'used for displays
    Public itemPaymentList As New List(Of ItemPayment)
    Public itemPaymentListToUpd As New List(Of ItemPayment)
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""

    Private errorList As New List(Of ErrorClass)

    Private mResponseQueue As New Queue(Of String)
    Private mItemPaymentParsedQueue As New Queue(Of List(Of ItemPayment))

    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler

    Public Sub ClearErrorList()
        ' This replaces the list instead of clearing it, so a reference obtained earlier from
        ' GetErrorList keeps its old entries.
        errorList = New List(Of ErrorClass)
    End Sub


    ''' <summary>
    ''' Returns the number of ItemPayment records reported by the QuickBooks connection (or -1 on failure)
    ''' </summary>
    ''' <returns>The number of records.  If the return is -1.  This is bad</returns>
    Public Function GetItemPaymentRecordCount(Optional MaxReturned As Integer = 0,
                                    Optional ByRef errorMsg As String = "") As Integer

        Try
            ' gConnected is shared connection state. This check is the only guard, and no
            ' connection is attempted here.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return -1
            End If

            ' The list is reset before any check, so after an early return or cancel the public
            ' itemPaymentList is empty rather than holding the previous results.
            itemPaymentList = New List(Of ItemPayment)
            Dim resultList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                ' The extra arguments mark this as a metadata request. The count is read from the
                ' response attributes by GetRecordCountAttributes, not from returned records.
                .OpenAggregateOnly("ItemPaymentQueryRq", "MetaDataOnly", "Start", "")


                ' 2147483647 is Integer.MaxValue, so the count is never capped by MaxReturned. The
                ' MaxReturned parameter has no effect on this request.
                .CreateElement("MaxReturned", "2147483647")
                ' OwnerID 0 asks QuickBooks to include public data extensions (custom fields) with
                ' each record.
                .CreateElement("OwnerID", "0")


                .EndAggregate("ItemPaymentQueryRq")
                gResponse = gXmlBuilder.NewSendRequest()


            End With
            ' The builder is replaced after sending so the next request does not start from this
            ' request's XML.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' Cancellation is checked again after the send, so a cancel raised during the request
            ' discards the response that came back.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return -1

            End If
            ' An empty response means the send itself failed. gError and gStatusMessage hold the
            ' reason.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If

            GetRecordCountAttributes(TableNameQB)

            ' TryParse also stores the count in gtotalRecord as a side effect. A missing or
            ' non-numeric count returns -1, the same value used for every other failure.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                Return Integer.Parse(gRetCount)
            Else
                Return -1
            End If

        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try


    End Function

    ''' <summary>
    ''' Returns a list of ItemPayments filtered by their active status in QBFC
    ''' </summary>
    ''' <param name="ActiveStatus">Optional Active Status Flag: Defaults to Both (which is both Active and Inactive elements).  
    ''' Other options include: ActiveOnly and InactiveOnly</param>
    ''' <param name="MaxReturned">Maximum number returned per query. Overrides Max.  This should only be used for testing purposes</param>
    ''' <param name="errorMsg">Optional Error return on failure (ByRef)</param>
    ''' <returns>Returns a list of ItemPayment objects</returns>
    Public Function GetAllItemPayment(
             Optional ByVal ActiveStatus As Enumerations.qbActiveStatus = Enumerations.qbActiveStatus.All,
             Optional MaxReturned As Integer = 0,
             Optional ByRef errorMsg As String = "") As List(Of ItemPayment)
        Dim retList As New List(Of ItemPayment)
        ' Every path returns a non-Nothing list, empty on failure. Callers must check errorMsg or
        ' ErrorEvent to tell a failure from a query with no matches.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return retList
            End If

            ' The list is reset before any check, so after an early return or cancel the public
            ' itemPaymentList is empty rather than holding the previous results.
            itemPaymentList = New List(Of ItemPayment)
            Dim resultList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return retList
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("ItemPaymentQueryRq", "", "", "")
                ' A MaxReturned of zero or less writes no element, so the result is not capped.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                ' ActiveStatus goes for All too: left out, QuickBooks answers active records only.
                .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus)) 'is more efficient.. more targeted


                .CreateElement("OwnerID", "0")


                .EndAggregate("ItemPaymentQueryRq")
                gResponse = .NewSendRequest()


            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return retList

            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return retList
            End If
            GetAttributes(TableNameQB)

            ' Only status code "0" counts as success. Any other code, informational ones included,
            ' takes the error path and returns an empty list without parsing.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage

                ' The walk fills itemPaymentList, and retList is that same instance. Callers
                ' holding the result share it with the public field until the next call replaces
                ' it.
                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                retList = itemPaymentList
                Return retList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return retList
            End If


        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return retList
        End Try


    End Function


    ''' <summary>
    '''  Returns a list of ItemPayments from ListIDs or for an individual QB Ref one id at a time (use can be either specific ids or full refs) This is a workaround function for cases when specific Ids or full refs 
    ''' are not consecutive using NONE as the filter so you can keep the query at a single call.
    ''' </summary>
    ''' <param name="ListID">ListID to be added</param>
    ''' <param name="ListIDs">Optional List of ItemPayments by ListIDs</param>
    ''' <param name="MaxReturned">Maximum number returned per query. Overrides Max.  This should only be used for testing purposes</param>
    ''' <param name="errorMsg">Optional Error return on failure (ByRef)</param>
    ''' <returns>Returns a list of ItemPayment objects</returns>
    Public Function GetItemPaymentByListIDs(ByVal ListID As String,
             Optional ListIDs As List(Of String) = Nothing,
             Optional MaxReturned As Integer = 0,
             Optional ByRef errorMsg As String = "") As List(Of ItemPayment)
        Dim retList As New List(Of ItemPayment)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return retList
            End If

            itemPaymentList = New List(Of ItemPayment)
            Dim resultList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return retList
            End If
            Dim ListIDList As New List(Of String)
            ' ListIDList is a copy of the caller's list, so adding ListID below does not change
            ' the caller's ListIDs.
            If Not IsNothing(ListIDs) Then
                ListIDList = New List(Of String)(ListIDs)
            End If
            ' A Nothing ListID is skipped, but an empty string is still sent as a ListID element.
            If Not IsNothing(ListID) Then
                ListIDList.Add(ListID)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("ItemPaymentQueryRq", "", "", "")
                ' If both ListID and ListIDs are Nothing, no ListID element is written and the
                ' query is unfiltered, returning every ItemPayment.
                For Each ID As String In ListIDList
                    .CreateElement("ListID", ID)
                Next

                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .CreateElement("OwnerID", "0")


                .EndAggregate("ItemPaymentQueryRq")
                gResponse = .NewSendRequest()


            End With
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return retList

            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return retList
            End If
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage

                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                retList = itemPaymentList
                Return retList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return retList
            End If


        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return retList
        End Try


    End Function

    ''' <summary>
    '''  Returns a list of ItemPayment from FullNames or for an individual QB FullName. This is a workaround function for cases when specific ListIDs or full refs 
    ''' are not consecutive using NONE as the filter so you can keep the query at a single call.
    ''' </summary>
    ''' <param name="FullName">FullName to be added</param>
    ''' <param name="FullNames">Optional List of ItemPayments by FullNames</param>
    ''' <param name="MaxReturned">Maximum number returned per query. Overrides Max.  This should only be used for testing purposes</param>
    ''' <param name="errorMsg">Optional Error return on failure (ByRef)</param>
    ''' <returns>Returns a list of ItemPayment objects</returns>
    Public Function GetItemPaymentByFullNames(ByVal FullName As String,
             Optional FullNames As List(Of String) = Nothing,
             Optional MaxReturned As Integer = 0,
             Optional ByRef errorMsg As String = "") As List(Of ItemPayment)
        Dim retList As New List(Of ItemPayment)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return retList
            End If

            itemPaymentList = New List(Of ItemPayment)
            Dim resultList As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return retList
            End If

            Dim FullNameList As New List(Of String)
            ' FullNameList is a copy of the caller's list, so adding FullName below does not
            ' change the caller's FullNames.
            If Not IsNothing(FullNames) Then
                FullNameList = New List(Of String)(FullNames)
            End If
            ' A Nothing FullName is skipped, but an empty string is still sent as a FullName
            ' element.
            If Not IsNothing(FullName) Then
                FullNameList.Add(FullName)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()

                .OpenAggregateOnly("ItemPaymentQueryRq", "", "", "")
                ' If both FullName and FullNames are Nothing, no FullName element is written and
                ' the query is unfiltered, returning every ItemPayment.
                For Each name As String In FullNameList
                    .CreateElement("FullName", name)
                Next

                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .CreateElement("OwnerID", "0")


                .EndAggregate("ItemPaymentQueryRq")
                gResponse = .NewSendRequest()


            End With


            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return retList

            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return retList
            End If
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage

                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                retList = itemPaymentList
                Return retList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return retList
            End If


        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return retList
        End Try


    End Function


End Class
