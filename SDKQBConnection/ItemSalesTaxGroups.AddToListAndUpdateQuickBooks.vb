' Queries, deletes, adds and updates item sales tax group records in QuickBooks by building qbXML
' requests on the shared gXmlBuilder, sending them, and parsing responses into ItemSalesTaxGroup
' objects. Connection, cancellation and result state pass between calls through shared globals
' such as gConnected, gCancel, gResponse, gError, gResponseQBError and the gStatus fields. Records
' are first staged with AddToItemSalesTaxGroupList, each carrying an Operation value.
' UpdateQuickBooks then sends each record to AddSetRecords, UpdateRecords or
' DeleteListRecordFromQB according to that value and collects the parsed replies.
' StartRecordAndDataBlock begins an iterator-based paged read and returns the first block as a
' queue.
#Region "Imports"

Imports Enumerations
Imports System.Runtime.InteropServices

#End Region

Partial Public Class ItemSalesTaxGroups


	' Const

	' For GetRecordsAndData.

	' For the events

	Public Function GetItemSalesTaxGroupByClassListIDWithChildren(ByVal ListIDWithChildren As String,
																ByVal Optional MaxReturned As Integer = Nothing,
																ByRef Optional errorMsg As String = "") As List(Of ItemSalesTaxGroup)

		' Every failure path returns a new empty list rather than Nothing, so callers tell failure
		' from an empty result only through errorMsg or ErrorEvent.
		Try

			If gConnected = False Then
				errorMsg = "No QuickBooks connection was found"
				RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
				Return New List(Of ItemSalesTaxGroup)
			End If

			' Resets the shared itemSalesTaxGroupList, discarding earlier results and anything
			' staged by AddToItemSalesTaxGroupList; the walk below refills it and it is returned
			' on success.
			itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

			Dim req As New List(Of String)

			RaiseEvent StatusEvent("Querying QuickBooks")
			' Cancellation is checked before sending and again after the reply, so a cancel set
			' during the request still discards its result.
			If gCancel Then
				RaiseEvent CancelEvent()
				Return New List(Of ItemSalesTaxGroup)
			End If

			gXmlBuilder = New XMLBLDR()
			With gXmlBuilder
				.NewClear()
				.OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "", "", "")
				' MaxReturned defaults to Nothing, which is 0 for an Integer, so the element is
				' left out unless a positive limit is given; for example 0 or -5 sends no limit.
				If MaxReturned > 0 Then
					.CreateElement("MaxReturned", MaxReturned)
				End If
				' The class filter is nested inside the query request, and its aggregate must be
				' closed before the request aggregate is closed.
				.OpenAggregateOnly("ClassFilter", "", "", "")
				.CreateElement("ListIDWithChildren", ListIDWithChildren)
				.EndAggregate("ClassFilter")
				.CreateElement("OwnerID", "0")
				.EndAggregate("ItemSalesTaxGroupQueryRq")
				gResponse = .NewSendRequest()
			End With

			' The builder is replaced after the send so the next request does not start from this
			' query's XML.
			gXmlBuilder = New XMLBLDR()


			RaiseEvent StatusEvent("QuickBooks Queried")

			If gCancel Then
				RaiseEvent CancelEvent()
				Return New List(Of ItemSalesTaxGroup)
			End If

			' An empty response means the send produced nothing, and the reason is taken from
			' gError and gStatusMessage.
			If gResponse = "" Then
				errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
				RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
				Return New List(Of ItemSalesTaxGroup)
			End If

			' Housekeeping on the AttributeList
			GetAttributes(TableNameQB)

			' Status code "0" is the only status treated as success; the global status values are
			' copied to this instance's properties before parsing so callers can read them
			' afterwards.
			If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' Parses the reply with an empty response string and both flags False, the plain
                ' query mode, appending the results to itemSalesTaxGroupList.
                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)
                Return itemSalesTaxGroupList
            Else
				errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
				RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
				Return New List(Of ItemSalesTaxGroup)
			End If

		Catch ex As Exception

			errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
			RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
			Return New List(Of ItemSalesTaxGroup)

		End Try
	End Function

	''' <summary>
	''' Works the same way as the ListID class query, but fills the class filter with
	''' FullNameWithChildren instead of ListIDWithChildren.
	''' </summary>
	Public Function GetItemSalesTaxGroupByClassFullNameWithChildren(ByVal FullNameWithChildren As String,
																ByVal Optional MaxReturned As Integer = Nothing,
																ByRef Optional errorMsg As String = "") As List(Of ItemSalesTaxGroup)

		Try

			If gConnected = False Then
				errorMsg = "No QuickBooks connection was found"
				RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
				Return New List(Of ItemSalesTaxGroup)
			End If

			itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

			Dim req As New List(Of String)

			RaiseEvent StatusEvent("Querying QuickBooks")
			If gCancel Then
				RaiseEvent CancelEvent()
				Return New List(Of ItemSalesTaxGroup)
			End If

			gXmlBuilder = New XMLBLDR()
			With gXmlBuilder
				.NewClear()
				.OpenAggregateOnly("ItemSalesTaxGroupQueryRq", "", "", "")
				If MaxReturned > 0 Then
					.CreateElement("MaxReturned", MaxReturned)
				End If
				.OpenAggregateOnly("ClassFilter", "", "", "")
				.CreateElement("FullNameWithChildren", FullNameWithChildren)
				.EndAggregate("ClassFilter")
				.CreateElement("OwnerID", "0")
				.EndAggregate("ItemSalesTaxGroupQueryRq")
				gResponse = .NewSendRequest()
			End With

			gXmlBuilder = New XMLBLDR()


			RaiseEvent StatusEvent("QuickBooks Queried")

			If gCancel Then
				RaiseEvent CancelEvent()
				Return New List(Of ItemSalesTaxGroup)
			End If

			If gResponse = "" Then
				errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
				RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
				Return New List(Of ItemSalesTaxGroup)
			End If

			' Housekeeping on the AttributeList
			GetAttributes(TableNameQB)

			If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)
                Return itemSalesTaxGroupList
            Else
				errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
				RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
				Return New List(Of ItemSalesTaxGroup)
			End If

		Catch ex As Exception

			errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
			RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
			Return New List(Of ItemSalesTaxGroup)

		End Try
	End Function

	''' <summary>
	''' Returns True only when the delete passes three checks in order: no transport error in
	''' gError, no QuickBooks error in gResponseQBError, and status code "0".
	''' </summary>
	Public Function DeleteItemSalesTaxGroupFromQuickBooksByListID(ByVal ListID As String,
														   ByRef Optional errorMsg As String = "") As Boolean

        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return False
            End If

            ' Clears gError so a value left over from an earlier call is not mistaken for a
            ' failure of this delete.
            gError = ""

            DeleteListRecordFromQB(ListID, TableNameQB)

            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            ' Check the status message.
            If gStatusCode = "0" Then
                ' The success message includes the ListID so that event listeners can tell which
                ' record was removed.
                RaiseEvent StatusEvent("Record deleted.ListID: " & ListID)
                Return True
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Builds a record from plain string values, appends it to the shared itemSalesTaxGroupList,
    ''' and returns that same instance. The Operation value, "add", "update" or "delete" in any
    ''' case, later decides what UpdateQuickBooks does with it. On an exception, the returned empty
    ''' object is not added to the list.
    ''' </summary>
    Public Function AddToItemSalesTaxGroupList(ByVal _ListID As String,
                                        ByVal _Name As String,
                                        ByVal Optional _TimeCreated As String = "",
                                        ByVal Optional _TimeModified As String = "",
                                        ByVal Optional _EditSequence As String = "",
                                        ByVal Optional _BarCodeValue As String = "",
                                        ByVal Optional _IsActive As String = "",
                                        ByVal Optional _ItemDesc As String = "",
                                        ByVal Optional _ExternalGUID As String = "",
                                        ByVal Optional _UserData As String = "",
                                        ByVal Optional _Operation As String = "",
                                        ByRef Optional errorMsg As String = "") As ItemSalesTaxGroup

        Try

            Dim tempItemSalesTaxGroup As ItemSalesTaxGroup = New ItemSalesTaxGroup()
            With tempItemSalesTaxGroup
                .ListID = _ListID
                .Name = _Name
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .BarCodeValue = _BarCodeValue
                .IsActive = _IsActive
                .ItemDesc = _ItemDesc
                .ExternalGUID = _ExternalGUID
                .UserData = _UserData
                .Operation = _Operation
            End With
            itemSalesTaxGroupList.Add(tempItemSalesTaxGroup)
            Return tempItemSalesTaxGroup

        Catch ex As Exception
            errorMsg = ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New ItemSalesTaxGroup()
        End Try
    End Function

    ''' <summary>
    ''' Sends each record to QuickBooks according to its Operation and returns the records parsed
    ''' from successful add and update replies. Failures are written to errorList through NewError
    ''' and the loop moves on, so one bad record does not stop the rest. A record whose Operation is
    ''' none of the three known values sends nothing and is skipped without an error entry.
    ''' </summary>
    Public Function UpdateQuickBooks(ByVal _ItemSalesTaxGroup As ItemSalesTaxGroup,
                                     Optional _ItemSalesTaxGroupList As List(Of ItemSalesTaxGroup) = Nothing) As List(Of ItemSalesTaxGroup)
        Try

            If gConnected = False Then
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTaxGroup)
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTaxGroup)
            End If

            ' Create a new list.
            Dim tempItemSalesTaxGroupList As New List(Of ItemSalesTaxGroup)

            ' The request ID starts at 1 and goes up once per record on every path, so the third
            ' record gets ID 3 even when the first two failed.
            Dim cdtr As Integer = 1
            Dim tList As New List(Of ItemSalesTaxGroup)

            If Not IsNothing(_ItemSalesTaxGroupList) Then
                ' Copies the caller's list so that appending the single record does not change it.
                tList = New List(Of ItemSalesTaxGroup)(_ItemSalesTaxGroupList)
            End If
            ' The single record is processed after all records from the list.
            If Not IsNothing(_ItemSalesTaxGroup) Then
                tList.Add(_ItemSalesTaxGroup)
            End If

            For Each taxGroup As ItemSalesTaxGroup In tList
                Try
                    ' Clear the gErrors
                    gError = ""
                    ' Per-record state is cleared so that an earlier record's response or error
                    ' cannot be read as this record's result.
                    gResponse = ""
                    gResponseQBError = ""
                    ' Keeps UserData so it can be copied onto the object parsed from this record's
                    ' reply below.
                    gUserData = taxGroup.UserData
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return New List(Of ItemSalesTaxGroup)
                    End If

                    ' Deletes only send the request; their outcome is neither checked here nor
                    ' added to the returned list.
                    If LCase(taxGroup.Operation) = "delete" Then

                        ' Delete the Object but not quite as thorough.
                        DeleteListRecordFromQB(taxGroup.ListID, TableNameQB)
                        cdtr = cdtr + 1
                        Continue For

                    End If

                    ' The Operation value is lowercased before comparing, so "Add", "ADD" and
                    ' "add" all take this path.
                    If LCase(taxGroup.Operation) = "add" Then
                        AddSetRecords(taxGroup, cdtr)
                    End If
                    If LCase(taxGroup.Operation) = "update" Then
                        UpdateRecords(taxGroup, cdtr)
                    End If

                    ' Response
                    If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                        ' An error is logged only when a response or a QuickBooks error exists; an
                        ' empty response with no QB error means validation already logged through
                        ' NewError, or nothing was sent.
                        If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, taxGroup.ListID, errorList)
                        cdtr = cdtr + 1
                        Continue For
                    End If
                    ' Parses the reply in add or update mode to match the operation, which adds
                    ' the resulting record to the returned list.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        WalkItemSalesTaxGroupQueryRs(tempItemSalesTaxGroupList, gResponse, LCase(taxGroup.Operation) = "add", LCase(taxGroup.Operation) = "update")
                        ' Assumes the walk appended the record for this reply as the last element,
                        ' and puts the saved UserData back onto it.
                        tempItemSalesTaxGroupList.Item(tempItemSalesTaxGroupList.Count - 1).UserData = gUserData
                    End If
                    cdtr = cdtr + 1
                Catch ex As Exception
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, taxGroup.ListID, errorList)
                    cdtr = cdtr + 1
                End Try

            Next

            Return tempItemSalesTaxGroupList

        Catch ex As Exception
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTaxGroup)

        End Try
    End Function

    ''' <summary>
    ''' Validates the record first, then writes the header, body and footer onto gXmlBuilder in that
    ''' order before sending. Any failure leaves gResponse empty, which UpdateQuickBooks uses to
    ''' skip the record.
    ''' </summary>
    Private Sub AddSetRecords(ByVal _tempItemSalesTaxGroup As ItemSalesTaxGroup, ByVal _requestID As Integer)
        Try
            Dim errorMsg As String = ""

            ' Check the user data for the record anomolies for AddRq
            errorMsg = _tempItemSalesTaxGroup.CheckBeforeSend_AddRq()

            If errorMsg = "" Then
                ' Build the Header
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' Build the Records
                Dim qbError As String = _tempItemSalesTaxGroup.BuildXml_AddRq()

                ' A non-empty result from BuildXml_AddRq stops the add before sending;
                ' UpdateQuickBooks then logs it from gResponseQBError.
                If qbError <> "" Then
                    gResponseQBError = qbError
                    Exit Sub
                End If

                ' Build the Footer
                BuildXmlTableFooterAddRq(TableNameQB)

                ' Send the AddRq
                gResponse = gXmlBuilder.NewSendRequest()

                ' Housekeeping on the AttributeChangeList
                GetAttributesFromAddRs(TableNameQB)

                ' Check the status message.
                StatusCode = gStatusCode
                ' Status values are copied to the instance so the caller can check the outcome of
                ' the last add.
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

            Else
                ' On failed validation nothing is sent, and the validation message is logged
                ' against the record's ListID.
                Call NewError(TableNameQB, "AddRecords", errorMsg, _tempItemSalesTaxGroup.ListID, errorList)
            End If

        Catch ex As Exception
            Call NewError(TableNameQB, "AddRecords", ex.Message, _tempItemSalesTaxGroup.ListID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Validates and sends a modify request, resending while QuickBooks replies with status "3200".
    ''' Before each resend, the EditSequence is taken from the reply. The loop stops on any other
    ''' status, and the final status is copied to the instance.
    ''' </summary>
    Private Sub UpdateRecords(ByVal _tempItemSalesTaxGroup As ItemSalesTaxGroup, ByVal _requestID As Integer)
        Try
            ' A place to see what the error is.
            Dim errorMsg As String = ""
            Dim qbError As String = ""

            ' Check the user data for the record anomolies for ModRq
            errorMsg = _tempItemSalesTaxGroup.CheckBeforeSend_ModRq()

            If errorMsg = "" Then
                ' Each pass rebuilds the whole request, so a resend carries the EditSequence taken
                ' from the previous reply.
                Do
                    ' Build the Header
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' Build the Records
                    qbError = _tempItemSalesTaxGroup.BuildXml_ModRq()

                    If qbError <> "" Then
                        gResponseQBError = qbError
                        Exit Sub
                    End If

                    ' Build the Footer
                    BuildXmlTableFooterModRq(TableNameQB)

                    ' Send the Mod Request
                    gResponse = gXmlBuilder.NewSendRequest()

                    ' Housekeeping on the AttributeChangeList
                    GetAttributesFromModRs(TableNameQB)

                    ' Check for a status code of 3200.
                    If (gStatusCode = "3200") Then
                        ' This local list hides the shared field of the same name, so parsing here
                        ' leaves the shared list unchanged.
                        Dim itemSalesTaxGroupList As List(Of ItemSalesTaxGroup) = New List(Of ItemSalesTaxGroup)()
                        WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, gResponse, False, True)
                        ' If the reply yields no record, First throws, and the catch below logs it
                        ' under the record's ListID.
                        _tempItemSalesTaxGroup.EditSequence = itemSalesTaxGroupList.First().EditSequence
                    Else
                        ' Any status other than "3200", success included, ends the loop.
                        Exit Do
                    End If
                Loop

                ' Check the status message.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

            Else
                Call NewError(TableNameQB, "UpdateRecords", errorMsg, _tempItemSalesTaxGroup.ListID, errorList)
            End If

        Catch ex As Exception
            Call NewError(TableNameQB, "UpdateRecords", ex.Message, _tempItemSalesTaxGroup.ListID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the iterator-based read and returns the first block of records in reply order. The
    ''' ByRef counters report the totals to the caller. Later blocks are read elsewhere through the
    ''' shared iterator state set up here.
    ''' </summary>
    Public Function StartRecordAndDataBlock(ByVal MaxReturnedPerRequest As Integer,
                                     ByRef Optional errorMsg As String = "",
                                     ByRef Optional TotalRecordNumber As Integer = Nothing,
                                     ByRef Optional ReturnedRecordNumber As Integer = Nothing,
                                     ByRef Optional RemainingRecordNumber As Integer = Nothing) As Queue(Of ItemSalesTaxGroup)
        Try

            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New Queue(Of ItemSalesTaxGroup)
            End If

            Dim InvoiceList As New List(Of ItemSalesTaxGroup)
            Dim QueueList As New Queue(Of ItemSalesTaxGroup)

            ' Sets the block size on the shared task before the iterator starts, so each request
            ' returns at most this many records.
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemSalesTaxGroup)
            End If

            ' Sends the first iterator request, leaving the reply in gResponse and its counts in
            ' gRetCount and gIteratorRemainingCount.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTaxGroup, True, "")
            ' Total is records returned plus records remaining; for example, 100 returned and 250
            ' remaining gives 350. A non-numeric count makes Integer.Parse throw, and the catch
            ' below reports it.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount holds how many records have been read so far, starting with this first
            ' block.
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemSalesTaxGroup)
            End If

            ' Parses the first block's reply in plain query mode into InvoiceList.
            WalkItemSalesTaxGroupQueryRs(InvoiceList, gResponse, False, False)

            ' Enqueuing in list order keeps the records in the order they appeared in the reply.
            For Each invt In InvoiceList
                QueueList.Enqueue(invt)
            Next

            Return QueueList

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of ItemSalesTaxGroup)
        End Try
    End Function

End Class
