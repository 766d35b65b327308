' Bill records are read from and written back to QuickBooks by building qbXML requests in the
' shared gXmlBuilder, sending them, and parsing the replies with WalkBillQueryRs. Three query
' methods each send one BillQueryRq with a single filter: account, reference-number match or
' reference-number range. Each fills billList and returns it. UpdateQuickBooks walks a batch of
' bills. It sends each one as a delete, add or update according to its Operation text, and
' collects the bills parsed from the add and mod replies. StartRecordAndDataBlock starts a
' block-by-block fetch and returns the first block as a queue. All of these share module-level
' state (gConnected, gCancel, gResponse, gError and the gStatus values). Every send overwrites
' that state, so each method reads it straight after its own send.
Imports Enumerations
Partial Public Class Bills
    'recordcount of current query or view
    ''' <summary>
    ''' errorMsg is ByRef, so callers that pass a variable get the same text that ErrorEvent
    ''' carries. It stays unchanged on success.
    ''' </summary>
    Public Function GetBillByAccountFullNameWithChildren(ByVal FullNameWithChildren As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Bill)
        ' Sends a BillQueryRq filtered on the given account name and turns the reply into bills.
        ' Every failure path (no connection, cancel, empty reply, non-zero status, exception)
        ' returns a new empty list rather than Nothing, so callers can enumerate the result
        ' without a null check.
        Dim requestIDList As List(Of String)
        Try
            ' The connection is checked before any XML is built. errorMsg gets the bare text,
            ' while the event text carries the "Bill table:" prefix.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If
            'we clear the list before query
            billList = New List(Of Bill)
            'OK now we query on the name
            'we make a generic list of string to stock the requestID so when we send will be done on the good order
            requestIDList = New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            '*****************************************************
            'Are we cancelling?
            '*****************************************************
            If gCancel Then
                ' Cancel is tested once before the request is built and again after the send. A
                ' cancel raised during the send still discards the reply.
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If
            '*****************************************************
            gXmlBuilder = New XMLBLDR
            '*****************************************************
            With gXmlBuilder
                'Bills
                '===========================================================================================================
                .NewClear()
                ' The elements are created in the order BillQueryRq carries them: MaxReturned, the
                ' filter aggregate, PaidStatus, then the two Include flags. A new element has to
                ' go in at its place in that sequence.
                .OpenAggregateOnly("BillQueryRq", "", "", "")

                ' A value of 0 or less writes no MaxReturned element, so no limit is sent. For
                ' example, 50 writes MaxReturned 50.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)

                .OpenAggregateOnly("AccountFilter", "", "", "")
                ' The account name is written exactly as passed in. No trimming or checking
                ' happens here.
                .CreateElement("FullNameWithChildren", FullNameWithChildren)

                .EndAggregate("AccountFilter")
                ' All sends no element, which leaves paid and unpaid bills both in the
                ' result.
                If Not PaidStatus = qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                ' Each Include flag is written as "1" only when it is True. False leaves the
                ' element out instead of sending "0".
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")


                .EndAggregate("BillQueryRq")
                ' The reply text goes into the shared gResponse. The empty-reply test below treats
                ' an empty string as a failed send.
                gResponse = .NewSendRequest
            End With
            '-------------------------------------------------------------------------------------------------------------------
            gXmlBuilder = New XMLBLDR
            ' The builder is replaced before this point, so the next request starts from a fresh
            ' instance.
            RaiseEvent StatusEvent("QuickBooks Queried")

            '*****************************************************
            'Are we cancelling?
            '*****************************************************
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If
            '*****************************************************

            If gResponse = "" Then
                ' On an empty reply, errorMsg and the event both carry gError and gStatusMessage
                ' as the send left them.
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Bill)
            End If
            ' GetAttributes runs on the table name before gStatusCode is tested, so the test below
            ' sees whatever status it leaves.
            GetAttributes(TableNameQB)
            'we verify the erreur of the response
            If gStatusCode = "0" Then
                ' The status values are copied to the instance properties only on success. On a
                ' failed query the properties keep the values from the previous call.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The walk is given an empty response string and both add/update flags set to
                ' False. In UpdateQuickBooks it gets a reply text and one flag set. The parsed
                ' bills land in billList, which is then returned.
                WalkBillQueryRs(billList, "", False, False)
                Return billList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Bill)
            End If

        Catch ex As Exception
            ' Any exception, including one from the enum lookup or the parsing, ends here. It
            ' produces an empty list and the exception message.
            errorMsg = "Bill table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Bill)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same path as the account query, but the filter is a RefNumberFilter. The match
    ''' criterion is translated to its tag text through the gEnum lookup for qbMatchCriterion, and
    ''' it is written before RefNumber inside the filter.
    ''' </summary>
    Public Function GetBillByRefNumberMatch(ByVal RefNumber As String, MatchCriterion As qbMatchCriterion, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Bill)
        Dim requestIDList As List(Of String)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If
            'we clear the list before query
            billList = New List(Of Bill)
            'OK now we query on the name
            'we make a generic list of string to stock the requestID so when we send will be done on the good order
            requestIDList = New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            '*****************************************************
            'Are we cancelling?
            '*****************************************************
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If
            '*****************************************************
            gXmlBuilder = New XMLBLDR

            '*****************************************************
            With gXmlBuilder
                'Bills
                '===========================================================================================================
                .NewClear()
                .OpenAggregateOnly("BillQueryRq", "", "", "")
                ' MaxReturned again comes before the filter aggregate, and only when it is
                ' positive.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("RefNumberFilter", "", "", "")
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                .CreateElement("RefNumber", RefNumber)

                .EndAggregate("RefNumberFilter")

                ' The PaidStatus and Include elements follow the filter, exactly as in the account
                ' query.
                If Not PaidStatus = qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("BillQueryRq")
                gResponse = .NewSendRequest
            End With
            '-------------------------------------------------------------------------------------------------------------------
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            '*****************************************************
            'Are we cancelling?
            '*****************************************************
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If
            '*****************************************************

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                ' The error text is built from the globals the send left, so it describes this
                ' request only if nothing else sent in between.
                RaiseEvent ErrorEvent("Bill table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Bill)
            End If
            GetAttributes(TableNameQB)
            'we verify the erreur of the response
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' Parsing happens only after a status code of "0". Any other code gives an empty
                ' list, so a partial result is never returned.
                WalkBillQueryRs(billList, "", False, False)
                Return billList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Bill)
            End If

        Catch ex As Exception
            errorMsg = "Bill table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Bill)
        End Try
    End Function
    ''' <summary>
    ''' Same query path again, with a RefNumberRangeFilter. Both bounds are always written as given,
    ''' From before To, so there is no one-sided range form here.
    ''' </summary>
    Public Function GetBillByRefNumberRange(ByVal FromRefNumber As String, ByVal ToRefNumber As String, Optional ByVal IncludeLineItems As Boolean = False, Optional ByVal IncludeLinkedTxns As Boolean = False, Optional PaidStatus As qbPaidStatus = qbPaidStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Bill)
        Dim requestIDList As List(Of String)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If
            'we clear the list before query
            billList = New List(Of Bill)
            'OK now we query on the name
            'we make a generic list of string to stock the requestID so when we send will be done on the good order
            requestIDList = New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            '*****************************************************
            'Are we cancelling?
            '*****************************************************
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If
            '*****************************************************
            gXmlBuilder = New XMLBLDR

            '*****************************************************
            With gXmlBuilder
                'Bills
                '===========================================================================================================
                .NewClear()
                .OpenAggregateOnly("BillQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                .OpenAggregateOnly("RefNumberRangeFilter", "", "", "")
                .CreateElement("FromRefNumber", FromRefNumber)
                .CreateElement("ToRefNumber", ToRefNumber)

                .EndAggregate("RefNumberRangeFilter")

                If Not PaidStatus = qbPaidStatus.All Then .CreateElement("PaidStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbPaidStatus).GetEnumXMLtagByCode(PaidStatus))
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                If IncludeLinkedTxns Then .CreateElement("IncludeLinkedTxns", "1")

                .EndAggregate("BillQueryRq")
                ' The reply replaces gResponse, which later sends in UpdateQuickBooks will
                ' overwrite again.
                gResponse = .NewSendRequest
            End With
            '-------------------------------------------------------------------------------------------------------------------
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            '*****************************************************
            'Are we cancelling?
            '*****************************************************
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If
            '*****************************************************

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Bill)
            End If
            GetAttributes(TableNameQB)
            'we verify the erreur of the response
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' On success this returns the same billList instance that the class field now
                ' holds, not a copy.
                WalkBillQueryRs(billList, "", False, False)
                Return billList
            Else
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("Bill table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return New List(Of Bill)
            End If

        Catch ex As Exception
            ' Exceptions are reported through errorMsg and ErrorEvent, like the other query
            ' methods.
            errorMsg = "Bill table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Bill)
        End Try
    End Function
    ''' <summary>
    ''' Pushes a batch of bills to QuickBooks and returns the bills parsed from the add and mod
    ''' replies. Per-bill failures go to errorList through NewError and the loop moves on to the
    ''' next bill. ErrorEvent is raised only for a missing connection or an exception outside the
    ''' loop.
    ''' </summary>
    Public Function UpdateQuickBooks(_Bill As Bill, Optional ByVal _BillList As List(Of Bill) = Nothing) As List(Of Bill)
        Dim ReturnList As List(Of Bill)
        Dim RequestID As Integer
        Try
            '-------------------------------------------------------------------------------------------------------------------------------
            ' Checks
            '-------------------------------------------------------------------------------------------------------------------------------
            If Not gConnected Then
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New List(Of Bill)
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Bill)
            End If
            '---------------------------------------------------
            ' Initialization Before sending rq
            '----------------------------------------------------
            'for mass add/update/delete
            ReturnList = New List(Of Bill)
            ' RequestID starts at 1 and goes up once per bill on every path (delete, error,
            ' success, exception). The third bill in the working list therefore always gets ID 3.
            RequestID = 1
            Dim _listToUse As New List(Of Bill)
            ' The caller's list is copied so that appending the single bill does not change it.
            ' The single bill is processed last. When both arguments are Nothing, the loop does
            ' not run and an empty list comes back.
            If Not IsNothing(_BillList) Then _listToUse = New List(Of Bill)(_BillList)
            If Not IsNothing(_Bill) Then _listToUse.Add(_Bill)
            For Each _tempBill In _listToUse
                Try
                    '----------------------------------------------------
                    ' Initialization Before sending rq
                    '----------------------------------------------------
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' UserData is kept in a global across the send and put back on the bill parsed
                    ' from the reply.
                    gUserData = _tempBill.UserData
                    ' A cancel in the middle of the batch returns an empty list. Bills already
                    ' collected in ReturnList are dropped, even though their requests were already
                    ' sent.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return New List(Of Bill)
                    End If
                    '----------------------------------------------------
                    ' Verifications before sending
                    ' Delete sent right away
                    '----------------------------------------------------
                    If LCase(_tempBill.Operation) = "delete" Then
                        DeleteTxnRecordFromQB(_tempBill.TxnID, TableNameQB)
                        RequestID = RequestID + 1
                        Continue For
                    End If
                    '----------------------------------------------------
                    ' _querySent for the moment invoke custom Add and Update
                    '----------------------------------------------------
                    'Add new Request to XML. We stock the requestID to check the response data
                    If LCase(_tempBill.Operation) = "add" Then AddSetRecords(_tempBill, RequestID)
                    'Update new Request to XML. We stock the requestID to check the response data
                    If LCase(_tempBill.Operation) = "update" Then UpdateRecords(_tempBill, RequestID)

                    '----------------------------------------------------
                    ' Verifications if item hadn't been sent because of miscontent
                    ' global error in gResponse. gResponseQBError set only if we have debug checked
                    '----------------------------------------------------
                    If gResponseQBError <> "" Or (gResponse <> "" And gStatusCode <> "0") Then
                        NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, _tempBill.TxnID, errorList)
                        RequestID = RequestID + 1
                        Continue For
                    End If
                    '----------------------------------------------------
                    ' Verifications after sending : insert data if update successfull
                    ' gstatus set at the end of each individual record send, but we need gStatusCode for this verification
                    '
                    'here if there no error, we pass the data returned to a list and add it to response for requery
                    '----------------------------------------------------
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        WalkBillQueryRs(ReturnList, gResponse, LCase(_tempBill.Operation) = "add", LCase(_tempBill.Operation) = "update")
                        ReturnList(ReturnList.Count - 1).UserData = gUserData
                    End If
                    RequestID = RequestID + 1
                Catch ex As Exception
                    ' An exception for one bill is logged with its TxnID. RequestID still advances
                    ' so later bills keep their positions.
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, _tempBill.TxnID, errorList)
                    RequestID = RequestID + 1
                End Try
            Next

            Return ReturnList
        Catch ex As Exception
            ' This outer handler logs with an empty TxnID and raises ErrorEvent. It returns an
            ' empty list, dropping any bills already collected.
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Bill)
        End Try
    End Function
    'add data in QB
    Private Sub AddSetRecords(ByVal _tempBill As Bill, ByVal _requestID As Integer)
        ' Sends one add request. If CheckBeforeSend_AddRq returns text, the bill is logged to
        ' errorList and nothing is sent.
        Try
            Dim errorMsg As String = ""
            errorMsg = _tempBill.CheckBeforeSend_AddRq
            If errorMsg = "" Then
                '-----------------------------------------------------
                'first we add or modify the main table
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                Dim _errorString As String = _tempBill.BuildXml_AddRq()
                If _errorString <> "" Then
                    gResponseQBError = _errorString
                    Exit Sub
                End If

                BuildXmlTableFooterAddRq(TableNameQB)
                ' After the send, GetAttributesFromAddRs is called before the status values are
                ' copied to the properties. They are copied whatever the code is, so the caller
                ' decides success from gStatusCode.
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "AddRecords", errorMsg, _tempBill.TxnID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempBill.TxnID, errorList)
        End Try
    End Sub
    Private Sub UpdateRecords(ByVal _tempBill As Bill, ByVal _requestID As Integer)
        ' Sends one modify request and follows the same check/build/send steps as the add. In
        ' addition, it resends when QuickBooks rejects the edit sequence.
        Try
            Dim errorMsg As String = ""
            errorMsg = _tempBill.CheckBeforeSend_ModRq
            If errorMsg = "" Then
                '-----------------------------------------------------
                'first we add or modify the main table
LableStartCode:
                ' The retry jumps back to here, so each attempt rebuilds the header and body from
                ' scratch and picks up the refreshed EditSequence.
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                Dim _errorString As String = _tempBill.BuildXml_ModRq()
                If _errorString <> "" Then
                    gResponseQBError = _errorString
                    Exit Sub
                End If

                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromModRs(TableNameQB)

                'Following lines manage an editsequence that isn't good: we take the returned one and send again
                '----------------------------------------
                If gStatusCode = "3200" Then
                    ' On status 3200 the reply is parsed with the update flag, and the first
                    ' bill's EditSequence is copied onto the outgoing bill. If the reply holds no
                    ' bill, First throws, and the catch below logs it to errorList. The status
                    ' properties are set only after an attempt that did not return 3200.
                    Dim tempBillListQuery As New List(Of Bill)
                    WalkBillQueryRs(tempBillListQuery, gResponse, False, True)
                    _tempBill.EditSequence = tempBillListQuery.First.EditSequence
                    GoTo LableStartCode
                End If
                '----------------------------------------
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "UpdateRecords", errorMsg, _tempBill.TxnID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempBill.TxnID, errorList)
        End Try
    End Sub
    ''' <summary>
    ''' Starts a block-wise read of all bills and returns the first block as a queue. Its ByRef
    ''' counters give the total, the count in this block and the count still waiting in QuickBooks.
    ''' </summary>
    Public Function StartRecordAndDataBlock(ByVal MaxReturnedPerRequest As Integer,
                                            Optional ByRef errorMsg As String = "",
                                            Optional ByRef TotalRecordNumber As Integer = 0,
                                            Optional ByRef ReturnedRecordNumber As Integer = 0,
                                            Optional ByRef RemainingRecordNumber As Integer = 0
    ) As Queue(Of Bill)
        Dim billQBList As List(Of Bill)
        Dim billQueue As Queue(Of Bill)
        Try
            '-------------------------------------------------------------------------------------------------------------------------------
            ' Checks
            '-------------------------------------------------------------------------------------------------------------------------------
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Bill table: Error: No QuickBooks connection was found")
                Return New Queue(Of Bill)
            End If
            '---------------------------------------------------
            ' Initialization Before sending rq
            '----------------------------------------------------
            billQBList = New List(Of Bill)
            billQueue = New Queue(Of Bill)
            ' The block size goes onto gTask before GetRecordAndDataStart runs, so it is in place
            ' for that call.
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest
            RaiseEvent StatusEvent("Querying QuickBooks")
            '*****************************************************
            'Are we cancelling?
            '*****************************************************
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Bill)
            End If
            '---------------------------------------------------
            'Build XML File
            '----------------------------------------------------
            GetRecordAndDataStart(TableNameQB, qbTableName.Bill, True, "")
            ' The total is the returned count plus the remaining count. For example, gRetCount
            ' "100" and gIteratorRemainingCount "250" give a total of 350, 100 returned and 250
            ' remaining. Text that is not a number makes Integer.Parse throw, which ends in the
            ' catch with an empty queue.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount keeps the size of this block on the instance.
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount
            '*****************************************************
            'Are we cancelling?
            '*****************************************************
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Bill)
            End If
            '*****************************************************
            WalkBillQueryRs(billQBList, gResponse, False, False)
            ' WalkBillQueryRs above parses this block from gResponse. The bills are queued in the
            ' order parsed, so callers dequeue them in reply order.
            For Each _tempBill In billQBList
                billQueue.Enqueue(_tempBill)
            Next
            Return billQueue

        Catch ex As Exception
            ' Exceptions, including a failed count parse, are reported through errorMsg and
            ' ErrorEvent and give an empty queue.
            errorMsg = "Bill table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Bill table. ErrorExceptionMessage: " + ex.Message)
            Return New Queue(Of Bill)
        End Try
    End Function
End Class
