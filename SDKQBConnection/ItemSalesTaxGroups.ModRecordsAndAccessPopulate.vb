' Sends one edited sales tax group to QuickBooks and, when refresh is enabled, writes QuickBooks'
' reply back into the local database. ModRecords checks the record, then builds and sends the
' modify request. On status 3200 it takes a fresh edit sequence from the reply and sends again. It
' records each request/response pair in the global lists, then passes the parsed reply to
' SendResponseToDatabase, which chooses a writer by database type. The Access writer makes three
' passes over the list: main-table upsert, child tax-reference rows, then the shared items table.
' All of them share state through globals such as gCancel, the status fields, the counters,
' oConnAccess and commandAccess.
Imports MySql.Data.MySqlClient

Partial Public Class ItemSalesTaxGroups
#Region "Public Class Properties"
#End Region
#Region "Events"

#End Region
#Region "Modify QuickBooks"
    ''' <summary>
    ''' Returns nothing; the outcome is left in gOperationResult, the request/response lists, the
    ''' counters and NewError entries. Any exception inside is logged against the record's ListID
    ''' and does not reach the caller.
    ''' </summary>
    Private Sub ModRecords(_tempItemSalesTaxGroup As ItemSalesTaxGroup, _requestID As Integer)
        Dim ErrMsg As String
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            ' A cancel checked here stops the method before any request is built, so nothing is
            ' added to the request/response lists for this record.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ErrMsg = ""
            ' An empty string means the record passed the pre-send check; any other text is the
            ' reason, handled in the Else branch at the end.
            ErrMsg = _tempItemSalesTaxGroup.CheckBeforeSend_ModRq()

            If ErrMsg = "" Then
                Dim tempList As List(Of ItemSalesTaxGroup)

                'Modify XML messages loop
                Do
                    ' Each pass of the loop builds the whole request again from header to footer.
                    ' A retry therefore sends the record with its updated EditSequence.
                    Call BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    'We add here the element to be modified
                    ErrMsg = _tempItemSalesTaxGroup.BuildXml_ModRq()
                    If ErrMsg <> "" Then
                        ' If the body cannot be built, the partial request and the error text are
                        ' stored under the ListID. The method then leaves without sending anything
                        ' or setting gOperationResult.
                        gRequestXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, ErrMsg))
                        RaiseEvent StatusEvent("Error parsing record from database...")
                        Exit Sub
                    End If
                    Call BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest()

                    ' The status globals tested below (gStatusCode, gStatusSeverity,
                    ' gStatusMessage, gResponseQBError) are read as they stand after this call
                    ' parses gResponse.
                    Call GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then ''This is an edit sequence error
                        tempList = New List(Of ItemSalesTaxGroup)
                        ' The error reply is parsed into a scratch list and the first record's
                        ' EditSequence replaces the one held locally. If the reply yields no
                        ' record, First() throws and the outer Catch logs it. The loop ends only
                        ' on a status other than 3200.
                        Call WalkItemSalesTaxGroupQueryRs(tempList, gResponse, False, True)
                        _tempItemSalesTaxGroup.EditSequence = tempList.First().EditSequence
                    Else
                        Exit Do
                    End If

                Loop

                ' Example: a QuickBooks error text of "Name in use" becomes the result; with no
                ' such text, the severity (e.g. "Info") is used. Success overwrites this with
                ' "Updated" further down.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Because this runs after the loop, only the last attempt's request and response
                ' are recorded. Earlier 3200 attempts are not kept.
                gRequestXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, gResponse))

                ' Success needs both a severity other than "Error" and a non-empty reply. An empty
                ' reply is treated as a failure even without an error severity.
                If gStatusSeverity <> "Error" And gResponse <> "" Then 'if it did not fail or is not empty
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"

                    If gRefreshDatabase = True Then
                        ' The reply to a modify request is parsed like a query reply. The
                        ' resulting list replaces the class-level itemSalesTaxGroupList and is
                        ' written through the same database path used for queries.
                        itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)()
                        Call WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, gResponse, False, True)
                        ' Only the first parsed record gets the caller's gUserData. First() throws
                        ' on an empty parse, and the outer Catch handles that.
                        itemSalesTaxGroupList.First().UserData = gUserData
                        'Add to database the query response...
                        Call SendResponseToDatabase(itemSalesTaxGroupList)
                        ' The operation field is marked with the ListID from QuickBooks' reply,
                        ' not from the local record.
                        Call SetOperationFieldListID(TableNameDB, itemSalesTaxGroupList.First().ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If

                Else
                    ' On failure the database is not refreshed; the error is logged, and the
                    ' operation field is marked using the local record's ListID.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemSalesTaxGroup. " & gStatusMessage, gMyName, False)
                    Call SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' When the pre-send check fails, an empty request is stored beside the error text,
                ' so the two lists stay paired by ListID even though nothing was sent.
                gRequestXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, ErrMsg))
                glog.LogEntry(gError, "ItemSalesTaxGroup table. ListID: " & _tempItemSalesTaxGroup.ListID & ". Error . " & ErrMsg, gMyName, False)
                NewError(TableNameQB, "ModRecords", ErrMsg, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemSalesTaxGroup table. ListID:" + _tempItemSalesTaxGroup.ListID + ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region
#Region "Sending data to database"
    ' **************************************************************************
    ' Method: SendResponseToDatabase
    ' Description: This function sends the records from the Item Sales Tax Group table to database
    ' Parameters: _itemSalesTaxGroupList: Item Sales Tax Group list
    ' Return Values: NA
    ' **************************************************************************
    Private Sub SendResponseToDatabase(_itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        ' Only exceptions that escape a writer's own per-record handlers reach this Catch. In
        ' AccessPopulate that means the delete for a group with no tax references, or the group
        ' pass's Count on a null list.
        Try
            ' SQL Server and Azure share one path. Any other database type writes
            ' nothing and raises no error.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_itemSalesTaxGroupList)
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_itemSalesTaxGroupList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_itemSalesTaxGroupList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_itemSalesTaxGroupList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_itemSalesTaxGroupList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ItemSalesTaxGroup Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

#Region "Access"
    ''' <summary>
    ''' Works through the list in three passes: main-table rows, then (if sub-tables are enabled)
    ''' itemsalestaxrefret rows, then items rows. A cancel in any pass leaves later passes undone,
    ''' and a failed record is logged and skipped without stopping the pass.
    ''' </summary>
    Private Sub AccessPopulate(_itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        Dim SQLcommand As String = ""
        Dim InsertCommand As String = ""
        Dim InsertSqlValues As String = ""
        Dim InsertFields As String = ""
        Dim recordNumber As Object = 0

        'use this to loop thru my list
        For Each _del As ItemSalesTaxGroup In _itemSalesTaxGroupList
            Try
                'track for later 
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'increase records sent
                gRecordSent += 1
                SQLcommand = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The count query runs only under one of these three conditions. Its result
                ' decides between UPDATE and INSERT below.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    InsertCommand = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(InsertCommand, oConnAccess)  'Execute command
                    ' A Nothing ListID is sent as an empty string so the parameter always has a
                    ' value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(_del.ListID, ""))
                    recordNumber = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If

                ' recordNumber is an Object holding the COUNT(*) result, so this comparison is
                ' late-bound. Example: a count of 1 takes the UPDATE path and 0 takes the INSERT
                ' path.
                If recordNumber > 0 Then
                    SQLcommand = "UPDATE " & TableNameDB & " Set "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()


                        ' Only TimeCreated is written without a leading comma. Without it, the
                        ' leading comma is removed once the SET list is built.
                        If _del.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it cannot parse. The per-record
                            ' Catch then logs the record, and the loop moves to the next one.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_del.TimeCreated))
                            SQLcommand &= "TimeCreated=@TimeCreated"
                        End If

                        If _del.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_del.TimeModified))
                            SQLcommand &= ",TimeModified=@TimeModified"
                        End If

                        If _del.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _del.EditSequence)
                            SQLcommand &= ",EditSequence=@EditSequence"
                        End If

                        If _del.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _del.Name)
                            SQLcommand &= ",Name=@Name"
                        End If

                        If _del.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", _del.BarCodeValue)
                            SQLcommand &= ",BarCodeValue=@BarCodeValue"
                        End If

                        If _del.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "True"/"False" text in any case.
                            ' Other values throw and the record is skipped through the Catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_del.IsActive))
                            SQLcommand &= ",IsActive=@IsActive"
                        End If

                        If _del.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", _del.ItemDesc)
                            SQLcommand &= ",ItemDesc=@ItemDesc"
                        End If

                        If _del.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _del.ExternalGUID)
                            SQLcommand &= ",ExternalGUID=@ExternalGUID"
                        End If

                        ' LSData is always set to an empty string, so the SET list is never empty.
                        ' Example: with only Name present, "Set ,Name=@Name,LSData=@LSData"
                        ' becomes "Set Name=@Name,LSData=@LSData".
                        .Parameters.AddWithValue("@LSData", "")
                        SQLcommand &= ",LSData=@LSData"
                        SQLcommand = SQLcommand.Replace("Set ,", "Set ")

                        If _del.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _del.UserData)
                            SQLcommand &= ",UserData=@UserData"
                        End If

                        ' OleDb binds parameters by position, not by name. For that reason each
                        ' parameter is added in the same order as its placeholder appears in the
                        ' text, and ListID is added last to match the trailing WHERE.
                        .Parameters.AddWithValue("@ListID", If(_del.ListID, ""))
                        SQLcommand &= " WHERE ListID=@ListID"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SQLcommand
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded count only statements that ran without throwing,
                    ' because each follows ExecuteNonQuery.
                    gRowsUpdated += 1
                Else
                    InsertFields = ""
                    InsertSqlValues = ""
                    SQLcommand = "INSERT INTO " & TableNameDB & " ( "

                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is the only insert column without a leading comma. Without it, the
                        ' lists' leading comma is trimmed when the statement is put together.
                        If _del.ListID <> "" Then

                            .Parameters.AddWithValue("@ListID", _del.ListID)
                            InsertFields &= "ListID"
                            InsertSqlValues &= "@ListID"
                        End If
                        If _del.TimeCreated <> "" Then

                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_del.TimeCreated))
                            InsertFields &= ",TimeCreated"
                            InsertSqlValues &= ",@TimeCreated"
                        End If
                        If _del.TimeModified <> "" Then

                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_del.TimeModified))
                            InsertFields &= ",TimeModified"
                            InsertSqlValues &= ",@TimeModified"
                        End If
                        If _del.EditSequence <> "" Then

                            .Parameters.AddWithValue("@EditSequence", _del.EditSequence)
                            InsertFields &= ",EditSequence"
                            InsertSqlValues &= ",@EditSequence"
                        End If
                        If _del.Name <> "" Then

                            .Parameters.AddWithValue("@Name", _del.Name)
                            InsertFields &= ",Name"
                            InsertSqlValues &= ",@Name"
                        End If
                        If _del.BarCodeValue <> "" Then

                            .Parameters.AddWithValue("@BarCodeValue", _del.BarCodeValue)
                            InsertFields &= ",BarCodeValue"
                            InsertSqlValues &= ",@BarCodeValue"
                        End If
                        If _del.IsActive <> "" Then

                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_del.IsActive))
                            InsertFields &= ",IsActive"
                            InsertSqlValues &= ",@IsActive"
                        End If
                        If _del.ItemDesc <> "" Then

                            .Parameters.AddWithValue("@ItemDesc", _del.ItemDesc)
                            InsertFields &= ",ItemDesc"
                            InsertSqlValues &= ",@ItemDesc"
                        End If
                        If _del.ExternalGUID <> "" Then

                            .Parameters.AddWithValue("@ExternalGUID", _del.ExternalGUID)
                            InsertFields &= ",ExternalGUID"
                            InsertSqlValues &= ",@ExternalGUID"
                        End If
                        If _del.UserData <> "" Then

                            .Parameters.AddWithValue("@UserData", _del.UserData)
                            InsertFields &= ",UserData"
                            InsertSqlValues &= ",@UserData"
                        End If

                        ' Example: with ListID empty and only Name set, the fields are ",Name" and
                        ' the values ",@Name". After trimming the statement reads "INSERT INTO
                        ' <table> ( Name ) VALUES ( @Name )".
                        SQLcommand &= InsertFields.TrimStart(","c) & " ) VALUES ( " & InsertSqlValues.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SQLcommand
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandAccess is a shared field, so it is disposed here as well when a statement
                ' throws before its normal Dispose.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _del.ListID & ". " & SQLcommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try
        Next


        ' When this flag is off, child rows are left as they are in the database, while main and
        ' items rows are still written.
        If gSupportSubTablesPopulate = True Then
            For Each tempItemSalesTaxGroup As ItemSalesTaxGroup In _itemSalesTaxGroupList

                If tempItemSalesTaxGroup.itemSalesTaxRefRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Existing child rows for this group are deleted first, so the tax item
                        ' references are replaced rather than added to. A group with no references
                        ' gets only the delete, so its old child rows are removed.
                        DeleteChildRecordFromDB("itemsalestaxrefret", tempItemSalesTaxGroup.ListID)

                        RaiseEvent StatusEvent("Sending to database: ItemSalesTaxRef")

                        ' Progress for child rows restarts at 1 for each group and is reported
                        ' against that group's own reference count.
                        Dim subRecordCount As Int64 = 0
                        Dim subtotalCount As Int64 = tempItemSalesTaxGroup.itemSalesTaxRefRetList.Count

                        For Each _cde In tempItemSalesTaxGroup.itemSalesTaxRefRetList
                            subRecordCount += 1
                            RaiseEvent RecordEvent(subRecordCount, subtotalCount)

                            InsertFields = ""
                            InsertSqlValues = ""
                            SQLcommand = "INSERT INTO itemsalestaxrefret ( "

                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                If _cde.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _cde.ItemSalesTaxRef_ListID)
                                    InsertFields &= "ItemSalesTaxRef_ListID"
                                    InsertSqlValues &= "@ItemSalesTaxRef_ListID"
                                End If

                                If _cde.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _cde.ItemSalesTaxRef_FullName)
                                    InsertFields &= ",ItemSalesTaxRef_FullName"
                                    InsertSqlValues &= ",@ItemSalesTaxRef_FullName"
                                End If

                                ' PARENT_IDKEY comes from each child object as it stands. This
                                ' method does not set it from the group's ListID.
                                If _cde.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _cde.PARENT_IDKEY)
                                    InsertFields &= ",PARENT_IDKEY"
                                    InsertSqlValues &= ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 leaves the column out of the insert. Any other
                                ' value is sent as text.
                                If _cde.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _cde.SeqNum.ToString)
                                    InsertFields &= ",SeqNum"
                                    InsertSqlValues &= ",@SeqNum"
                                End If

                                SQLcommand &= InsertFields.TrimStart(","c) & " ) VALUES ( " & InsertSqlValues.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLcommand
                            End With
                            ' The Catch sits outside the child loop, so one failing insert skips
                            ' the rest of that group's references. The next group is still
                            ' processed.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next

                    Catch ex As Exception
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & tempItemSalesTaxGroup.ListID & ". " & SQLcommand & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message)
                    End Try
                Else
                    DeleteChildRecordFromDB("itemsalestaxrefret", tempItemSalesTaxGroup.ListID)
                End If
            Next
        End If

        For Each _tempItem In _itemSalesTaxGroupList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The items row for this ListID is deleted and then inserted again, so items holds
                ' the latest name, bar code and GUID for the group. This pass runs whether or not
                ' sub-tables are enabled.
                Call DeleteListRecordFromDB("items", _tempItem.ListID)

                InsertFields = ""
                InsertSqlValues = ""
                SQLcommand = "INSERT INTO items ( "

                commandAccess = New OleDb.OleDbCommand
                With commandAccess
                    .Parameters.Clear()
                    If _tempItem.ListID <> "" Then

                        .Parameters.AddWithValue("@ListID", _tempItem.ListID)
                        InsertFields &= "ListID"
                        InsertSqlValues &= "@ListID"
                    End If
                    If _tempItem.Name <> "" Then
                        ' The group's Name is stored in the items table's FullName column.
                        .Parameters.AddWithValue("@FullName", _tempItem.Name)
                        InsertFields &= ",FullName"
                        InsertSqlValues &= ",@FullName"
                    End If
                    ' TableName is always written, so each items row records which table the item
                    ' came from.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    InsertFields &= ",TableName"
                    InsertSqlValues &= ",@TableName"
                    If _tempItem.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", _tempItem.BarCodeValue)
                        InsertFields &= ",BarCodeValue"
                        InsertSqlValues &= ",@BarCodeValue"
                    End If
                    If _tempItem.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", _tempItem.ExternalGUID)
                        InsertFields &= ",ExternalGUID"
                        InsertSqlValues &= ",@ExternalGUID"
                    End If

                    SQLcommand &= InsertFields.TrimStart(","c) & " ) VALUES ( " & InsertSqlValues.TrimStart(","c) & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = SQLcommand
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Catch ex As Exception
                ' A failure here skips only this item's insert. The delete above has already run,
                ' so that ListID can be left without an items row.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _tempItem.ListID & ". " & SQLcommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try
        Next
    End Sub
#End Region

#End Region

End Class
