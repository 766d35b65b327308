' Queries QuickBooks for credit-card refund records by sending an ARRefundCreditCardQueryRq,
' filtered either by entity or by account, and returns the matches as lists of ARRefundCreditCard.
' All five public functions follow the same sequence: check the shared connection flag, build one
' request with the shared gXmlBuilder, send it into gResponse, call GetAttributes(TableNameQB),
' then pass the class field aRRefundCreditCardList to WalkARRefundCreditCardQueryRs and return
' that same list. They differ only in which filter aggregate they write and what goes inside it.
' Progress, cancellation and failure are reported through StatusEvent, CancelEvent and ErrorEvent.
' Every early exit returns an empty list rather than Nothing, so callers can iterate the result
' without a null check.
Imports SDKQBConnection.XMLBLDR
Imports SDKDatabase
Partial Public Class ARRefundCreditCards

    ''' <summary>
    ''' Filters by entity ListID including its children. The ByRef errorMsg is written only on
    ''' failure paths, so on success it keeps whatever the caller passed in. A cancel returns an
    ''' empty list without touching errorMsg or raising ErrorEvent, so CancelEvent is the only way
    ''' to tell a cancel apart from a query that found nothing.
    ''' </summary>
    Public Function GetARRefundCreditCardByEntityListIDWithChildren(ByVal ListIDWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Dim returnList As List(Of ARRefundCreditCard)
        Try
            ' Nothing is built or sent when the shared connection flag is off; the caller gets an
            ' empty list plus both the errorMsg text and an ErrorEvent.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)() 'exit function if not connected
            End If

            ' A fresh list is assigned to the class field on each call, so a list returned by an
            ' earlier call is not cleared or reused by this one.
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim aRRefundCreditCardChargeRetList = New List(Of String)

            'Build initial request XML
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' First cancel check, made before any XML is built, so a cancel requested earlier
            ' skips the round trip entirely.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)()
            End If

            ' Elements are written in the order these calls are made, so MaxReturned, the filter
            ' aggregate and IncludeLineItems appear in the request in that sequence.
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")

                ' Only a positive limit is sent: MaxReturned = 25 writes a MaxReturned element of
                ' 25, while the default 0, or any negative value, leaves the element out and puts
                ' no limit in the request.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)


                ' The entity filter holds exactly one child here, the single ListIDWithChildren
                ' value given by the caller.
                .OpenAggregateOnly("EntityFilter", "", "", "")
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("EntityFilter")

                ' When False nothing is written, rather than a "0" element, so the request carries
                ' no line-item setting at all.
                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                .EndAggregate("ARRefundCreditCardQueryRq")

                ' The raw response text is stored in the shared gResponse; the empty check below
                ' tests that value.
                gResponse = .NewSendRequest()


            End With
            ' A new builder replaces the one just used, so the next user of gXmlBuilder starts
            ' from a new instance instead of this request's content.
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' Second cancel check, made after the send: a response that has already arrived is
            ' discarded and an empty list is returned.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)()
            End If

            ' An empty response counts as failure; the message is composed from the shared gError
            ' and gStatusMessage values.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            'Get Attributes (one)
            GetAttributes(TableNameQB)
            ' Only a status code of exactly "0" is treated as success. The status values are
            ' copied onto this instance only here, so after a failed call StatusCode,
            ' StatusSeverity and StatusMessage still hold the values from the last successful
            ' query.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                ' The walk receives the same list object that is returned two lines later, so
                ' whatever it adds to aRRefundCreditCardList is what the caller gets back.
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)

                'Sync source data to output
                returnList = aRRefundCreditCardList
            Else
                ' A non-zero status produces the same message format as the empty-response case,
                ' but is reached only after GetAttributes has run.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                returnList = New List(Of ARRefundCreditCard)
            End If
            Return returnList
        Catch ex As Exception
            ' Any exception raised while building, sending or walking lands here. The exception
            ' message is reported through both errorMsg and ErrorEvent, and the caller still
            ' receives an empty list.
            errorMsg = "ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the ListID version above; only the filter child changes, to
    ''' FullNameWithChildren, so the entity is matched by its full name rather than by its list ID.
    ''' </summary>
    Public Function GetARRefundCreditCardByEntityFullNameWithChildren(ByVal FullNameWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Dim returnList As List(Of ARRefundCreditCard)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)() 'exit function if not connected
            End If

            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim aRRefundCreditCardChargeRetList = New List(Of String)

            'Build initial request XML
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)()
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")

                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)


                .OpenAggregateOnly("EntityFilter", "", "", "")
                ' The caller's string is passed as given; no trimming or empty-string check
                ' happens here.
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("EntityFilter")

                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                .EndAggregate("ARRefundCreditCardQueryRq")

                gResponse = .NewSendRequest()


            End With
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)()
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            'Get Attributes (one)
            GetAttributes(TableNameQB)
            ' As in the other variants, a non-"0" status skips the walk, so aRRefundCreditCardList
            ' stays as the empty list created at the start of this call.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)

                'Sync source data to output
                returnList = aRRefundCreditCardList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                returnList = New List(Of ARRefundCreditCard)
            End If
            Return returnList
        Catch ex As Exception
            errorMsg = "ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try
    End Function


    ''' <summary>
    ''' Filters by account and accepts several ListIDs at once, all written into a single
    ''' AccountFilter in a single request.
    ''' </summary>
    Public Function GetARRefundCreditCardByAccountListIDs(ByVal ListIDs As List(Of String), Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Dim returnList As List(Of ARRefundCreditCard)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)() 'exit function if not connected
            End If

            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim aRRefundCreditCardChargeRetList = New List(Of String)

            'Build initial request XML
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)()
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")

                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)


                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' Each ID becomes its own ListID element, in list order, so the list {"A","B"}
                ' writes two ListID elements inside one AccountFilter. An empty list writes no
                ' children and sends an empty AccountFilter. A Nothing list throws here, which the
                ' Catch block turns into an empty result with an error message.
                For Each e As String In ListIDs
                    .CreateElement("ListID", e)
                Next
                .EndAggregate("AccountFilter")

                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                .EndAggregate("ARRefundCreditCardQueryRq")

                gResponse = .NewSendRequest()


            End With
            ' This runs only after a send; the early returns above it leave the current builder in
            ' place.
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)()
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            'Get Attributes (one)
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)

                'Sync source data to output
                returnList = aRRefundCreditCardList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                returnList = New List(Of ARRefundCreditCard)
            End If
            Return returnList
        Catch ex As Exception
            errorMsg = "ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try
    End Function


    ''' <summary>
    ''' Account filter by full names; the structure is identical to the ListIDs variant except for
    ''' the element name written for each entry.
    ''' </summary>
    Public Function GetARRefundCreditCardByAccountFullNames(ByVal FullNames As List(Of String), Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Dim returnList As List(Of ARRefundCreditCard)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)() 'exit function if not connected
            End If

            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim aRRefundCreditCardChargeRetList = New List(Of String)

            'Build initial request XML
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)()
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")

                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)


                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' One FullName element per entry, in list order; duplicates in FullNames are
                ' written twice, because nothing here removes them.
                For Each e As String In FullNames
                    .CreateElement("FullName", e)
                Next
                .EndAggregate("AccountFilter")

                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                .EndAggregate("ARRefundCreditCardQueryRq")

                gResponse = .NewSendRequest()


            End With
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)()
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            'Get Attributes (one)
            GetAttributes(TableNameQB)
            ' Success again depends only on gStatusCode; gResponse having content is not enough by
            ' itself.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)

                'Sync source data to output
                returnList = aRRefundCreditCardList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                returnList = New List(Of ARRefundCreditCard)
            End If
            Return returnList
        Catch ex As Exception
            errorMsg = "ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try
    End Function


    ''' <summary>
    ''' Account counterpart of the first function: one ListIDWithChildren value placed inside
    ''' AccountFilter instead of EntityFilter.
    ''' </summary>
    Public Function GetARRefundCreditCardByAccountListIDWithChildren(ByVal ListIDWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Dim returnList As List(Of ARRefundCreditCard)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)() 'exit function if not connected
            End If

            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim aRRefundCreditCardChargeRetList = New List(Of String)

            'Build initial request XML
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)()
            End If

            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")

                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)


                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' Unlike the two list-based account variants, exactly one child element is written
                ' here, whatever the string holds.
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("AccountFilter")

                If IncludeLineItems Then
                    .CreateElement("IncludeLineItems", "1")
                End If

                .EndAggregate("ARRefundCreditCardQueryRq")

                gResponse = .NewSendRequest()


            End With
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)()
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            End If

            'Get Attributes (one)
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)

                'Sync source data to output
                returnList = aRRefundCreditCardList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ARRefundCreditCard table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                returnList = New List(Of ARRefundCreditCard)
            End If
            ' On success this is the class field itself, not a copy, so it holds the same list
            ' object as aRRefundCreditCardList until the next call assigns a new one.
            Return returnList
        Catch ex As Exception
            errorMsg = "ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ARRefundCreditCard table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try
    End Function
End Class
