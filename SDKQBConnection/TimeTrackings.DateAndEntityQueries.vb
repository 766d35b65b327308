Imports Enumerations

Partial Public Class TimeTrackings

#Region "Public Methods"

    ''' <summary>
    ''' Retrieves a set of TimeTracking objects using QBXmlRequests and the TxnDate field.
    ''' </summary>
    ''' <param name="FromTxnDate">Date in which the TimeTracking were created on or after the specified DateTime value.</param>
    ''' <param name="ToTxnDate">Date in which the TimeTracking were created on or before the specified DateTime value.</param>
    ''' <param name="MaxReturned">[optional, default value is 0] Allows specifying a maximum number of records to be returned. A value of 0 for this parameter means there will be no restriction on number of records returned.</param>
    ''' <param name="errorMsg">[optional] Error Message description in case there was an error during the method execution.</param>
    ''' <returns>System.Collections.Generic.List(Of TimeTracking). Returns a list of TimeTracking objects.</returns>
    ''' <remarks>If there was an error executing the method, an empty list of TimeTracking objects will be returned.</remarks>
    Public Function GetTimeTrackingTxnDateRange(ByVal FromTxnDate As Date, ByVal ToTxnDate As Date,
Optional ByVal MaxReturned As Integer = 0,
Optional ByRef errorMsg As String = "") As List(Of TimeTracking)
        ' Every failure path returns a new empty list, never Nothing, and reports through
        ' errorMsg and ErrorEvent. An empty result and a failure look the same from the list
        ' alone, so callers must check errorMsg.
        Try
            'Exit from the function if No QB connection has been established
            If gConnected = False Then
                ' A missing connection is reported before any list is created, so
                ' timeTrackingList keeps whatever the previous call left in it.
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("TimeTracking table: Error: No QuickBooks connection was found")
                Return New List(Of TimeTracking)
            End If

            'Check date range to avoid error on QB
            If Date.Compare(FromTxnDate, ToTxnDate) >= 0 Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("TimeTracking table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of TimeTracking)
            End If

            ' The list is created before the cancel check and the request, so even a cancelled
            ' call has already replaced the previous list.
            timeTrackingList = New List(Of TimeTracking)

            'Save end of lastest get in QuickBooks of a this entity
            Dim ListIDs = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            ' gCancel is checked before the request is built and again after the response
            ' arrives; these methods never reset it, so once set, every later call ends here
            ' until other code clears it.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            'Create QBXMLRequest
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                ' MaxReturned is written inside the query aggregate before the filter
                ' aggregate; qbXML checks element order against its schema, so moving it after
                ' the filter would get the request rejected.
                .OpenAggregateOnly("TimeTrackingQueryRq", "", "", "")

                'MaxID 0 means return all
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                ' Date.ToString() formats with the current culture, so QBFormatDate receives
                ' culture-dependent text rather than a fixed pattern.
                .CreateElement("FromTxnDate", .QBFormatDate(FromTxnDate.ToString()))
                .CreateElement("ToTxnDate", .QBFormatDate(ToTxnDate.ToString()))
                .EndAggregate("TxnDateRangeFilter")

                .EndAggregate("TimeTrackingQueryRq")
                ' The response is kept in the global gResponse, and an empty string is the
                ' only sign of a failed send that is checked below.
                gResponse = .NewSendRequest()
            End With

            'Create Output container
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' By this point the request has already reached QuickBooks; cancelling here only
            ' discards the response.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            'Verify connection with QuickBooks
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

            'Get the attributes of the response message
            GetAttributes(TimeTrackings.TableNameQB)
            'If there was an error processing the request in QuickBooks, an empty list will be returned and an error message will be displayed
            If gStatusCode = "0" Then
                ' "0" is the qbXML success status; the public status fields are copied only on
                ' success, so after a failed call they still hold the values from the last
                ' successful query.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The walk fills timeTrackingList in place, and that same instance is
                ' returned, so the caller holds the field's list and later
                ' AddToTimeTrackingList calls append to it.
                WalkTimeTrackingQueryRs(timeTrackingList, "", False, False)

                Return timeTrackingList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

        Catch ex As Exception
            errorMsg = "TimeTracking table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("TimeTracking table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of TimeTracking)
        End Try
    End Function

    ''' <summary>
    ''' Retrieves a set of TimeTracking objects using QBXmlRequests and the TxnDate macro.
    ''' </summary>
    ''' <param name="DateMacro">Specifies a predefined date range in which the TimeTracking were created.</param>
    ''' <param name="MaxReturned">[optional, default value is 0] Allows specifying a maximum number of records to be returned. A value of 0 for this parameter means there will be no restriction on number of records returned.</param>
    ''' <param name="errorMsg">[optional] Error Message description in case there was an error during the method execution.</param>
    ''' <returns>System.Collections.Generic.List(Of TimeTracking). Returns a list of TimeTracking objects.</returns>
    ''' <remarks>If there was an error executing the method, an empty list of TimeTracking objects will be returned.</remarks>
    Public Function GetTimeTrackingTxnDateMacro(ByVal DateMacro As qbDateMacro,
Optional ByVal MaxReturned As Integer = 0,
Optional ByRef errorMsg As String = "") As List(Of TimeTracking)
        ' Same flow as the date-range query; only the filter content differs.
        Try
            'Exit from the function if No QB connection has been established
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("TimeTracking table: Error: No QuickBooks connection was found")
                Return New List(Of TimeTracking)
            End If

            timeTrackingList = New List(Of TimeTracking)

            'Save end of lastest get in QuickBooks of a this entity
            Dim ListIDs = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            'Create QBXMLRequest
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TimeTrackingQueryRq", "", "", "")

                'MaxID 0 means return all
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                ' Only the DateMacro element goes into the date filter here, with no
                ' FromTxnDate or ToTxnDate; the macro stands in for the explicit date pair.
                .OpenAggregateOnly("TxnDateRangeFilter", "", "", "")
                'XML tags for DateMacro is same than enum strings
                .CreateElement("DateMacro", gEnum.GetQBEnumByEnumType(EnumType.qbDateMacro).GetEnumXMLtagByCode(DateMacro))
                .EndAggregate("TxnDateRangeFilter")

                .EndAggregate("TimeTrackingQueryRq")
                gResponse = .NewSendRequest()
            End With

            'Create Output container
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            'Verify connection with QuickBooks
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

            'Get the attributes of the response message
            GetAttributes(TimeTrackings.TableNameQB)
            'If there was an error processing the request in QuickBooks, an empty list will be returned and an error message will be displayed
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkTimeTrackingQueryRs(timeTrackingList, "", False, False)

                Return timeTrackingList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

        Catch ex As Exception
            errorMsg = "TimeTracking table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("TimeTracking table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of TimeTracking)
        End Try
    End Function

    ''' <summary>
    ''' Retrieves a set of TimeTracking objects using QBXmlRequests and the filter EntityFilter.
    ''' </summary>
    ''' <param name="ListID">Retrieves those TimeTracking records for the entity with the ListID specified.</param>
    ''' <param name="ListIDs">[optional, default value is Nothing] Retrieves those TimeTracking records for the entities with the ListIDs specified.</param>
    ''' <param name="MaxReturned">[optional, default value is 0] Allows specifying a maximum number of records to be returned. A value of 0 for this parameter means there will be no restriction on number of records returned.</param>
    ''' <param name="errorMsg">[optional] Error Message description in case there was an error during the method execution.</param>
    ''' <returns>System.Collections.Generic.List(Of TimeTracking). Returns a list of TimeTracking objects.</returns>
    ''' <remarks>If there was an error executing the method, an empty list of TimeTracking objects will be returned.</remarks>
    Public Function GetTimeTrackingByEntityListIDs(ByVal ListID As String,
Optional ByVal ListIDs As List(Of String) = Nothing,
Optional ByVal MaxReturned As Integer = 0,
Optional ByRef errorMsg As String = "") As List(Of TimeTracking)
        ' Same flow as the date-range query, but it filters by entity ListID instead of by
        ' date.
        Try
            'Exit from the function if No QB connection has been established
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("TimeTracking table: Error: No QuickBooks connection was found")
                Return New List(Of TimeTracking)
            End If

            timeTrackingList = New List(Of TimeTracking)

            'Save end of lastest get in QuickBooks of a this entity
            Dim _ListIDs = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            Dim _EntityNames As New List(Of String)
            If Not IsNothing(ListIDs) Then
                _EntityNames = New List(Of String)(ListIDs)
            End If
            ' The single ListID is appended after any entries from ListIDs, so it is sent
            ' last.
            If Not IsNothing(ListID) Then _EntityNames.Add(ListID)

            'Create QBXMLRequest
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TimeTrackingQueryRq", "", "", "")

                'MaxID 0 means return all
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("TimeTrackingEntityFilter", "", "", "")
                ' One ListID element is written per entry, in list order; duplicates are sent
                ' as they are.
                For Each EntityName In _EntityNames
                    .CreateElement("ListID", EntityName)
                Next
                .EndAggregate("TimeTrackingEntityFilter")

                .EndAggregate("TimeTrackingQueryRq")
                gResponse = .NewSendRequest()
            End With

            'Create Output container
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            'Verify connection with QuickBooks
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

            'Get the attributes of the response message
            GetAttributes(TimeTrackings.TableNameQB)
            'If there was an error processing the request in QuickBooks, an empty list will be returned and an error message will be displayed
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkTimeTrackingQueryRs(timeTrackingList, "", False, False)

                Return timeTrackingList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

        Catch ex As Exception
            errorMsg = "TimeTracking table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("TimeTracking table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of TimeTracking)
        End Try
    End Function

    ''' <summary>
    ''' Retrieves a set of TimeTracking objects using QBXmlRequests and the filter EntityFilter.
    ''' </summary>
    ''' <param name="FullName">Retrieves those TimeTracking records for the Name specified. Enter the full name of the Name. If you want to return a Name and all of its sub-Names, use FullName with colons between the name components, for example IDProofType:IDProofSubTypeAmerican. If you want to return only those Names with the particular full name, include the optional MaxReturned with a value of 1.</param>
    ''' <param name="FullNames">[optional, default value is Nothing] Retrieves those TimeTracking records for the Name specified. Enter the full name of the Name. If you want to return a Name and all of its sub-Names, use FullName with colons between the name components, for example IDProofType:IDProofSubTypeAmerican. If you want to return only those Names with the particular full name, include the optional MaxReturned with a value of 1.</param>
    ''' <param name="MaxReturned">[optional, default value is 0] Allows specifying a maximum number of records to be returned. A value of 0 for this parameter means there will be no restriction on number of records returned.</param>
    ''' <param name="errorMsg">[optional] Error Message description in case there was an error during the method execution.</param>
    ''' <returns>System.Collections.Generic.List(Of TimeTracking). Returns a list of TimeTracking objects.</returns>
    ''' <remarks>If there was an error executing the method, an empty list of TimeTracking objects will be returned.</remarks>
    Public Function GetTimeTrackingByEntityFullNames(ByVal FullName As String,
Optional ByVal FullNames As List(Of String) = Nothing,
Optional ByVal MaxReturned As Integer = 0,
Optional ByRef errorMsg As String = "") As List(Of TimeTracking)
        ' Same flow as the ListID query, but entities are matched by FullName.
        Try
            'Exit from the function if No QB connection has been established
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("TimeTracking table: Error: No QuickBooks connection was found")
                Return New List(Of TimeTracking)
            End If

            timeTrackingList = New List(Of TimeTracking)

            'Save end of lastest get in QuickBooks of a this entity
            Dim ListIDs = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            Dim _EntityNames As New List(Of String)
            If Not IsNothing(FullNames) Then
                _EntityNames = New List(Of String)(FullNames)
            End If
            ' The single FullName is appended after any entries from FullNames, so it is sent
            ' last.
            If Not IsNothing(FullName) Then _EntityNames.Add(FullName)

            'Create QBXMLRequest
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("TimeTrackingQueryRq", "", "", "")

                'MaxID 0 means return all
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("TimeTrackingEntityFilter", "", "", "")
                For Each EntityName In _EntityNames
                    ' One FullName element is written per entry, in list order;
                    ' colon-separated names are passed through unchanged.
                    .CreateElement("FullName", EntityName)
                Next
                .EndAggregate("TimeTrackingEntityFilter")

                .EndAggregate("TimeTrackingQueryRq")
                gResponse = .NewSendRequest()
            End With

            'Create Output container
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)
            End If

            'Verify connection with QuickBooks
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

            'Get the attributes of the response message
            GetAttributes(TimeTrackings.TableNameQB)
            'If there was an error processing the request in QuickBooks, an empty list will be returned and an error message will be displayed
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                WalkTimeTrackingQueryRs(timeTrackingList, "", False, False)

                Return timeTrackingList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of TimeTracking)
            End If

        Catch ex As Exception
            errorMsg = "TimeTracking table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("TimeTracking table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of TimeTracking)
        End Try
    End Function


#Region "Add Methods"

    ''' <summary>
    ''' Builds a TimeTracking object in memory and appends it to timeTrackingList; no request is
    ''' sent to QuickBooks. It relies on one of the Get methods having created the list first.
    ''' </summary>
    Public Function AddToTimeTrackingList(ByVal TxnID As String,
Optional ByVal TimeCreated As String = "",
Optional ByVal TimeModified As String = "",
Optional ByVal EditSequence As String = "",
Optional ByVal TxnNumber As String = "",
Optional ByVal TxnDate As String = "",
Optional ByVal EntityRef_ListID As String = "",
Optional ByVal EntityRef_FullName As String = "",
Optional ByVal CustomerRef_ListID As String = "",
Optional ByVal CustomerRef_FullName As String = "",
Optional ByVal ItemServiceRef_ListID As String = "",
Optional ByVal ItemServiceRef_FullName As String = "",
Optional ByVal ClassRef_ListID As String = "",
Optional ByVal ClassRef_FullName As String = "",
Optional ByVal PayrollItemWageRef_ListID As String = "",
Optional ByVal PayrollItemWageRef_FullName As String = "",
Optional ByVal Rate As String = "",
Optional ByVal [Hours] As String = "",
Optional ByVal Minutes As String = "",
Optional ByVal Seconds As String = "",
Optional ByVal Notes As String = "",
Optional ByVal IsBillable As String = "",
Optional ByVal IsBilled As String = "",
Optional ByVal BillableStatus As String = "",
Optional ByVal ExternalGUID As String = "",
Optional ByVal UserData As String = "",
Optional ByVal Operation As String = "",
Optional ByRef errorMsg As String = ""
    ) As TimeTracking

        Try
            Dim retTimeTracking As New TimeTracking() With {
           .TxnID = TxnID,
           .TimeCreated = TimeCreated,
           .TimeModified = TimeModified,
           .EditSequence = EditSequence,
           .TxnNumber = TxnNumber,
           .TxnDate = TxnDate,
           .EntityRef_ListID = EntityRef_ListID,
           .EntityRef_FullName = EntityRef_FullName,
           .CustomerRef_ListID = CustomerRef_ListID,
           .CustomerRef_FullName = CustomerRef_FullName,
           .ItemServiceRef_ListID = ItemServiceRef_ListID,
           .ItemServiceRef_FullName = ItemServiceRef_FullName,
           .ClassRef_ListID = ClassRef_ListID,
           .ClassRef_FullName = ClassRef_FullName,
           .PayrollItemWageRef_ListID = PayrollItemWageRef_ListID,
           .PayrollItemWageRef_FullName = PayrollItemWageRef_FullName,
           .Rate = Rate,
           .Duration = If(Hours & Minutes & Seconds = "", "", "PT" & Val(Hours) & "H" & Val(Minutes) & "M" & Val(Seconds) & "S"),
           .Notes = Notes,
           .IsBillable = IsBillable,
           .IsBilled = IsBilled,
           .BillableStatus = BillableStatus,
           .ExternalGUID = ExternalGUID,
           .UserData = UserData,
           .Operation = Operation
       }

            ' If timeTrackingList is still Nothing, this throws, and the catch below returns
            ' an object that was never added.
            timeTrackingList.Add(retTimeTracking)

            Return retTimeTracking

        Catch ex As Exception
            RaiseEvent ErrorEvent("TimeTracking table. ErrorExceptionMessage: " & ex.Message)
            ' The object returned on failure is a new blank TimeTracking that is not in the
            ' list.
            Return New TimeTracking
        End Try
    End Function
#End Region

#Region "Delete Methods"
    ''' <summary>
    ''' Delete from QuickBooks a TimeTracking record with the TxnID specified.
    ''' </summary>
    ''' <param name="TxnID">Unique TimeTracking record identifier as assigned by Qb.</param>
    ''' <param name="errorMsg">[optional] Error Message description in case there was an error during the method execution.</param>
    ''' <returns>Boolean. Returns True if the record was deleted from QuickBooks.</returns>
    Public Function DeleteTimeTrackingFromQuickBooksByTxnID(ByVal TxnID As String,
                                            Optional ByRef errorMsg As String = "") As Boolean
        ' The checks run in a fixed order: a transport error in gError, then an error text in
        ' gResponseQBError, then the status code. Each check returns False before the next one
        ' runs.
        Try
            'Exit from the function if No QB connection has been established
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("TimeTracking table: Error: No QuickBooks connection was found")
                Return False
            End If

            ' gError is cleared first so that any non-empty value afterwards comes from this
            ' delete alone; without the reset, an error left by an earlier call would make a
            ' successful delete return False.
            gError = ""
            ' Whether the delete worked is reported only through globals (gError,
            ' gResponseQBError, gStatusCode), which the checks below read.
            DeleteTxnRecordFromQB(TxnID, TableNameQB)

            'Verify connection with QuickBooks
            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            'Verify the QuickBooks response
            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            'Check the status code of the response
            If gStatusCode = "0" Then
                ' The success message includes the TxnID so listeners can tell which record
                ' was removed.
                RaiseEvent StatusEvent("Record deleted.TxnID: " & TxnID)
                Return True
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("TimeTracking table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

        Catch ex As Exception
            errorMsg = "TimeTracking table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("TimeTracking table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try
    End Function
#End Region

#End Region

End Class
