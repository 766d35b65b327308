' Writes a list of sales tax group records into MySQL in three passes over the same list. The
' first pass upserts each group into the main table: a count by ListID picks between an UPDATE and
' an INSERT, each built only from the group's non-empty fields. The second pass runs when
' sub-tables are enabled and replaces each group's stored tax refs inside a transaction. The third
' pass deletes and reinserts each group's row in the shared items table. All passes reuse the
' commandMySQL field and the oConnMySQL connection, report progress through StatusEvent, and stop
' the whole method when gCancel is found set.
Imports MySql.Data.MySqlClient
Partial Public Class ItemSalesTaxGroups

#Region "Populate Methods"

#Region "MySQLServerPopulate"

    ''' <summary>
    ''' Every command here runs on oConnMySQL without opening it, so the connection must already be
    ''' open. The three loops run one after another, so every group's main-table write has finished
    ''' or failed before any group's refs or items row is touched. gRecordSent, gRowsUpdated and
    ''' gRowsAdded are shared counters that this method only increases.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        Dim objectMySQLCmd As String = ""
        ' Holds the SQL being built for the current record in every pass; the catch blocks log it,
        ' so the log shows the statement that failed.
        Dim updateMySQLCmdinsert As String = ""
        Dim insCols As String = ""
        Dim insVals As String = ""
        ' Declared outside the loop and never reset, so when the existence check below is skipped
        ' the branch follows the last count stored, which is 0 if no count has run and sends the
        ' record to INSERT.
        Dim RecCount As Object = 0

        'enter the records
        For Each _itemSalesTaxGroup In _itemSalesTaxGroupList
            Try

                ' Cancelling returns from the whole method, so the sub-table and items passes are
                ' skipped too, while rows already written stay.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    ' Counted before the write, so gRecordSent also includes records whose write
                    ' then fails.
                    gRecordSent += 1
                End If

                ' Cleared so that a failure in the count query logs an empty statement rather than
                ' the previous record's SQL.
                updateMySQLCmdinsert = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' None of these three conditions depends on the record; they are class and global
                ' flags.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    objectMySQLCmd = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(objectMySQLCmd, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", _itemSalesTaxGroup.ListID)
                    ' COUNT(*) returns a number, never null, so RecCount is 0 or more after this
                    ' call.
                    RecCount = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                If RecCount > 0 Then
                    ' Each optional column is set only when its source string is non-empty, so an
                    ' empty field leaves the stored value unchanged rather than clearing it.
                    updateMySQLCmdinsert = "UPDATE " & TableNameDB & " Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' TimeCreated is the only column appended without a leading comma; when it
                        ' is empty the clause starts with "Set ," and the Replace below removes
                        ' that comma.
                        If _itemSalesTaxGroup.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture; text it cannot
                            ' parse throws into the catch, and this record is not written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_itemSalesTaxGroup.TimeCreated))
                            updateMySQLCmdinsert = updateMySQLCmdinsert & "TimeCreated=@TimeCreated"
                        End If
                        If _itemSalesTaxGroup.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_itemSalesTaxGroup.TimeModified))
                            updateMySQLCmdinsert = updateMySQLCmdinsert & ",TimeModified=@TimeModified"
                        End If
                        If _itemSalesTaxGroup.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _itemSalesTaxGroup.EditSequence)
                            updateMySQLCmdinsert = updateMySQLCmdinsert & ",EditSequence=@EditSequence"
                        End If
                        If _itemSalesTaxGroup.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _itemSalesTaxGroup.Name)
                            updateMySQLCmdinsert = updateMySQLCmdinsert & ",Name=@Name"
                        End If
                        If _itemSalesTaxGroup.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", _itemSalesTaxGroup.BarCodeValue)
                            updateMySQLCmdinsert = updateMySQLCmdinsert & ",BarCodeValue=@BarCodeValue"
                        End If
                        If _itemSalesTaxGroup.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False" in any letter case,
                            ' with surrounding whitespace ignored; any other text throws into the
                            ' catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_itemSalesTaxGroup.IsActive))
                            updateMySQLCmdinsert = updateMySQLCmdinsert & ",IsActive=@IsActive"
                        End If
                        If _itemSalesTaxGroup.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", _itemSalesTaxGroup.ItemDesc)
                            updateMySQLCmdinsert = updateMySQLCmdinsert & ",ItemDesc=@ItemDesc"
                        End If
                        If _itemSalesTaxGroup.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _itemSalesTaxGroup.ExternalGUID)
                            updateMySQLCmdinsert = updateMySQLCmdinsert & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is always assigned, so the SET list is never empty and every
                        ' update blanks that column.
                        .Parameters.AddWithValue("@LSData", "")
                        updateMySQLCmdinsert = updateMySQLCmdinsert & ",LSData=@LSData"
                        ' For example, with TimeCreated empty and only Name set, "UPDATE t Set
                        ' ,Name=@Name,LSData=@LSData" becomes "UPDATE t Set
                        ' Name=@Name,LSData=@LSData". The match is case-sensitive and depends on
                        ' the "Set " literal above.
                        updateMySQLCmdinsert = updateMySQLCmdinsert.Replace("Set ,", "Set ")
                        ' Appended after the Replace; LSData always comes before it, so its
                        ' leading comma is never the first.
                        If _itemSalesTaxGroup.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _itemSalesTaxGroup.UserData)
                            updateMySQLCmdinsert = updateMySQLCmdinsert & ",UserData=@UserData"
                        End If
                        ' If() turns a Nothing ListID into an empty string, so the WHERE parameter
                        ' always has a value.
                        .Parameters.AddWithValue("@ListID", If(_itemSalesTaxGroup.ListID, ""))
                        updateMySQLCmdinsert = updateMySQLCmdinsert & " WHERE ListID=@ListID"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = updateMySQLCmdinsert
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Incremented only after ExecuteNonQuery returns, so a failed update is not
                    ' counted.
                    gRowsUpdated += 1
                Else
                    insCols = ""
                    insVals = ""
                    ' Column names and placeholders are added in step, one pair per non-empty
                    ' field, so both lists always match in length and order.
                    updateMySQLCmdinsert = "INSERT INTO " + TableNameDB + " ( "

                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' ListID goes first without a comma; when it is empty, the next column's
                        ' leading comma is removed by the TrimStart below.
                        If _itemSalesTaxGroup.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _itemSalesTaxGroup.ListID)
                            insCols = insCols & "ListID"
                            insVals = insVals & "@ListID"
                        End If
                        If _itemSalesTaxGroup.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_itemSalesTaxGroup.TimeCreated))
                            insCols = insCols & ",TimeCreated"
                            insVals = insVals & ",@TimeCreated"
                        End If
                        If _itemSalesTaxGroup.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_itemSalesTaxGroup.TimeModified))
                            insCols = insCols & ",TimeModified"
                            insVals = insVals & ",@TimeModified"
                        End If
                        If _itemSalesTaxGroup.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _itemSalesTaxGroup.EditSequence)
                            insCols = insCols & ",EditSequence"
                            insVals = insVals & ",@EditSequence"
                        End If
                        If _itemSalesTaxGroup.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _itemSalesTaxGroup.Name)
                            insCols = insCols & ",Name"
                            insVals = insVals & ",@Name"
                        End If
                        If _itemSalesTaxGroup.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", _itemSalesTaxGroup.BarCodeValue)
                            insCols = insCols & ",BarCodeValue"
                            insVals = insVals & ",@BarCodeValue"
                        End If
                        If _itemSalesTaxGroup.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_itemSalesTaxGroup.IsActive))
                            insCols = insCols & ",IsActive"
                            insVals = insVals & ",@IsActive"
                        End If
                        If _itemSalesTaxGroup.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", _itemSalesTaxGroup.ItemDesc)
                            insCols = insCols & ",ItemDesc"
                            insVals = insVals & ",@ItemDesc"
                        End If
                        If _itemSalesTaxGroup.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _itemSalesTaxGroup.ExternalGUID)
                            insCols = insCols & ",ExternalGUID"
                            insVals = insVals & ",@ExternalGUID"
                        End If
                        ' Unlike the update, the insert sets no LSData, so that column gets the
                        ' table's default.
                        If _itemSalesTaxGroup.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _itemSalesTaxGroup.UserData)
                            insCols = insCols & ",UserData"
                            insVals = insVals & ",@UserData"
                        End If


                        ' For example, with ListID empty and only Name set, insCols ",Name" trims
                        ' to "Name", giving "INSERT INTO t ( Name ) VALUES ( @Name )".
                        updateMySQLCmdinsert = updateMySQLCmdinsert & insCols.TrimStart(","c) & " ) VALUES ( " & insVals.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = updateMySQLCmdinsert
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' Logs the ListID with the SQL built so far, then records the error through
                ' NewError; the loop continues with the next group, so one bad record does not
                ' stop the pass.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _itemSalesTaxGroup.ListID & ". " & updateMySQLCmdinsert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try 'Try Populate

        Next

        'sub-tables
        If gSupportSubTablesPopulate Then
            ' This pass keeps no record of the first pass's failures, so a group whose main-table
            ' write failed still has its refs written.
            For Each _itemSalesTaxGroup In _itemSalesTaxGroupList
                ' Groups with an empty ref list get only the delete, so any child rows already
                ' stored for them are removed.
                If _itemSalesTaxGroup.itemSalesTaxRefRetList.Count > 0 Then
                    Try

                        ' The check comes before START TRANSACTION, so returning here never leaves
                        ' a transaction open.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The group's child rows are deleted before its refs are inserted, so the
                        ' table is rewritten rather than merged, in one transaction. If one insert
                        ' fails, the catch ends this group's loop and rolls back the delete and
                        ' the refs inserted before the failure.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("itemsalestaxrefret", _itemSalesTaxGroup.ListID)

                        RaiseEvent StatusEvent("Sending to database: ItemSalesTaxRef")
                        ' RecordEvent reports progress within this group's refs only, for example
                        ' 2 of 3, not across all groups.
                        Dim countdetails As Long = 0
                        Dim itemdetailsCount As Long = _itemSalesTaxGroup.itemSalesTaxRefRetList.Count
                        'enter the item List
                        For Each _itemSalesTaxRef In _itemSalesTaxGroup.itemSalesTaxRefRetList
                            countdetails = countdetails + 1
                            RaiseEvent RecordEvent(countdetails, itemdetailsCount)
                            insCols = ""
                            insVals = ""
                            ' Each ref becomes one INSERT, with columns added only for non-empty
                            ' values and the same leading-comma trimming as the main insert.
                            updateMySQLCmdinsert = "INSERT INTO itemsalestaxrefret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                If _itemSalesTaxRef.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _itemSalesTaxRef.ItemSalesTaxRef_ListID)
                                    insCols = insCols & "ItemSalesTaxRef_ListID"
                                    insVals = insVals & "@ItemSalesTaxRef_ListID"
                                End If
                                If _itemSalesTaxRef.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _itemSalesTaxRef.ItemSalesTaxRef_FullName)
                                    insCols = insCols & ",ItemSalesTaxRef_FullName"
                                    insVals = insVals & ",@ItemSalesTaxRef_FullName"
                                End If
                                ' PARENT_IDKEY comes from the ref itself, not from the group
                                ' ListID used by the delete above.
                                If _itemSalesTaxRef.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _itemSalesTaxRef.PARENT_IDKEY)
                                    insCols = insCols & ",PARENT_IDKEY"
                                    insVals = insVals & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out; any other value, 0
                                ' included, is sent as its string form.
                                If _itemSalesTaxRef.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _itemSalesTaxRef.SeqNum.ToString)
                                    insCols = insCols & ",SeqNum"
                                    insVals = insVals & ",@SeqNum"
                                End If
                                updateMySQLCmdinsert = updateMySQLCmdinsert & insCols.TrimStart(","c) & " ) VALUES ( " & insVals.TrimStart(","c) & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = updateMySQLCmdinsert
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next
                        ' Reached only when every ref was inserted without error. gCancel is not
                        ' checked between refs, so a cancel takes effect at the next group.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        RollbackMySQLTxn()
                        ' If START TRANSACTION or the delete failed, the SQL text logged is the
                        ' last statement built earlier, not one from this group.
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _itemSalesTaxGroup.ListID & ". " & updateMySQLCmdinsert & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This call has no transaction, no cancel check and no Try, so an exception
                    ' from it leaves the method and skips the items pass.
                    DeleteChildRecordFromDB("itemsalestaxrefret", _itemSalesTaxGroup.ListID)
                End If
            Next
        End If

        ' Runs whether or not sub-tables are enabled. Each group gets one row in the shared items
        ' table, and TableName records which table the group came from.
        For Each _itemSalesTaxGroup In _itemSalesTaxGroupList
            Try

                ' No RecordEvent is raised in this pass; only the status text changes.
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The row is replaced rather than updated in place. The delete and the insert are
                ' separate statements with no transaction begun here, so if the insert fails,
                ' nothing here restores the deleted row.
                DeleteListRecordFromDB("items", _itemSalesTaxGroup.ListID, False)

                insCols = ""
                insVals = ""
                updateMySQLCmdinsert = "INSERT INTO items ( "
                commandMySQL = New MySqlCommand
                With commandMySQL
                    .Parameters.Clear()
                    If _itemSalesTaxGroup.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", _itemSalesTaxGroup.ListID)
                        insCols = insCols & "ListID"
                        insVals = insVals & "@ListID"
                    End If
                    If _itemSalesTaxGroup.Name <> "" Then
                        ' The group's Name is stored in the items table's FullName column.
                        .Parameters.AddWithValue("@FullName", _itemSalesTaxGroup.Name)
                        insCols = insCols & ",FullName"
                        insVals = insVals & ",@FullName"
                    End If
                    ' TableName is always added, so the column list is never empty even when every
                    ' optional field is blank.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    insCols = insCols & ",TableName"
                    insVals = insVals & ",@TableName"

                    If _itemSalesTaxGroup.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", _itemSalesTaxGroup.BarCodeValue)
                        insCols = insCols & ",BarCodeValue"
                        insVals = insVals & ",@BarCodeValue"
                    End If
                    If _itemSalesTaxGroup.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", _itemSalesTaxGroup.ExternalGUID)
                        insCols = insCols & ",ExternalGUID"
                        insVals = insVals & ",@ExternalGUID"
                    End If
                    updateMySQLCmdinsert = updateMySQLCmdinsert & insCols.TrimStart(","c) & " ) VALUES ( " & insVals.TrimStart(","c) & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = updateMySQLCmdinsert
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _itemSalesTaxGroup.ListID & ". " & updateMySQLCmdinsert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)

            End Try

        Next

    End Sub

#End Region

#End Region

End Class
