' Copies a list of sales tax groups into SQL Server through the shared connection oConnSQL,
' reusing the class-level command field commandSQL for every statement. Each statement is
' assembled at run time: a field becomes a column and a parameter only when its string is
' non-empty, so an empty field is left out rather than written as an empty value. Progress goes
' out through StatusEvent and RecordEvent, and failures go to glog and NewError. The global flag
' gCancel is checked per group, and a cancel returns from the whole method, so the passes after it
' never run.
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.Common
Imports System.Data.SqlClient

Partial Public Class ItemSalesTaxGroups



    ''' <summary>
    ''' Writes the groups in three passes: group rows, then their tax code rows, then the shared
    ''' items rows. Each pass finishes for every group before the next begins. A failed group is
    ''' logged and skipped while the rest are still written; only a group's tax code rows (their
    ''' delete and inserts) run in a transaction. A group with no tax codes gets only the delete,
    ''' outside any transaction.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        Dim sqlcmd As String = ""
        Dim sqlcmdSub As String = ""
        Dim sqlcmdValues As String = ""
        ' Holds the existence query, which runs before the UPDATE or INSERT text in sqlcmd is
        ' built.
        Dim sqlcmdSub2 As String = "" 'For update only
        ' Declared outside the loop, so it carries over between groups; it is reset only when the
        ' existence query at the top of the loop actually runs.
        Dim myCount As Object = 0

        'Add/Update main table 
        For Each element As ItemSalesTaxGroup In _itemSalesTaxGroupList
            Try
                ' Cancelling returns from the method, so groups already written stay written and
                ' neither later pass runs.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                Else
                    ' gRecordSent keeps counting across calls and is reported against
                    ' gtotalRecord, so the progress bar spans the whole sync, not just this list.
                    gRecordSent = gRecordSent + 1
                    sqlcmd = ""
                    RaiseEvent StatusEvent("Sending to database: ItemSalesTaxGroup")
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' When none of these three settings holds, no lookup runs and myCount keeps
                    ' its earlier value, which is 0 until some lookup has run, so the group is
                    ' inserted.
                    If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                        'Query db to see if record exist
                        sqlcmdSub2 = "SELECT COUNT(*) FROM itemsalestaxgroup WHERE ListID = @ListID"
                        commandSQL = New SqlCommand(sqlcmdSub2, oConnSQL)
                        commandSQL.Parameters.AddWithValue("@ListID", element.ListID)
                        ' COUNT(*) returns a whole number, which myCount holds as an Object; the
                        ' comparison below works through late binding.
                        myCount = commandSQL.ExecuteScalar
                        commandSQL.Dispose()
                    End If

                    ' Any count above zero chooses UPDATE; 0 chooses INSERT.
                    If myCount > 0 Then
                        'Update record
                        sqlcmd = "UPDATE itemsalestaxgroup Set "
                        commandSQL = New SqlCommand
                        With commandSQL
                            .Parameters.Clear()

                            ' TimeCreated is the only assignment written without a leading comma;
                            ' when it is skipped, the next assignment starts with a comma that the
                            ' Replace below removes.
                            If element.TimeCreated <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                                sqlcmd = sqlcmd & "TimeCreated=@TimeCreated"
                            End If

                            If element.TimeModified <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                                sqlcmd = sqlcmd & ",TimeModified=@TimeModified"
                            End If

                            If element.EditSequence <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                                sqlcmd = sqlcmd & ",EditSequence=@EditSequence"
                            End If

                            If element.Name <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@Name", element.Name)
                                sqlcmd = sqlcmd & ",Name=@Name"
                            End If

                            If element.BarCodeValue <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@BarCodeValue", element.BarCodeValue)
                                sqlcmd = sqlcmd & ",BarCodeValue=@BarCodeValue"
                            End If

                            If element.IsActive <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                                sqlcmd = sqlcmd & ",IsActive=@IsActive"
                            End If

                            If element.ItemDesc <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@ItemDesc", element.ItemDesc)
                                sqlcmd = sqlcmd & ",ItemDesc=@ItemDesc"
                            End If

                            If element.ExternalGUID <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@ExternalGUID", element.ExternalGUID)
                                sqlcmd = sqlcmd & ",ExternalGUID=@ExternalGUID"
                            End If

                            '.AddWithValue allow Null, .Add(x)=0
                            .Parameters.AddWithValue("@LSData", "")
                            ' LSData is always assigned an empty string, so the SET list is never
                            ' empty even when every optional field is blank.
                            sqlcmd = sqlcmd & ",LSData=@LSData"
                            ' For example, with TimeCreated empty and only Name set, "Set
                            ' ,Name=@Name,LSData=@LSData" becomes "Set Name=@Name,LSData=@LSData".
                            ' This runs before UserData is appended because LSData already
                            ' guarantees an assignment follows "Set".
                            sqlcmd = sqlcmd.Replace("Set ,", "Set ")

                            If element.UserData <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@UserData", element.UserData)
                                sqlcmd = sqlcmd & ",UserData=@UserData"
                            End If


                            '.AddWithValue allow Null, .Add(x)=0
                            .Parameters.AddWithValue("@ListID", If(element.ListID, ""))
                            ' The ListID parameter above maps Nothing to an empty string, so the
                            ' WHERE clause always has a value to bind.
                            sqlcmd = sqlcmd & " WHERE ListID=@ListID"

                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = sqlcmd
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        ' This counts UPDATE statements that were executed, whether or not a row
                        ' actually changed.
                        GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                    Else
                        'Add record
                        'Determine SQL statement from existing data
                        sqlcmdSub = ""
                        sqlcmdValues = ""
                        sqlcmd = "INSERT INTO itemsalestaxgroup ( "
                        commandSQL = New SqlCommand
                        With commandSQL
                            .Parameters.Clear()
                            ' ListID is the only column added without a leading comma; the
                            ' TrimStart calls below strip the leading comma when it is absent.
                            If element.ListID <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@ListID", element.ListID)
                                sqlcmdSub = sqlcmdSub & "ListID"
                                sqlcmdValues = sqlcmdValues & "@ListID"
                            End If


                            If element.TimeCreated <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                                sqlcmdSub = sqlcmdSub & ",TimeCreated"
                                sqlcmdValues = sqlcmdValues & ",@TimeCreated"
                            End If

                            If element.TimeModified <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                                sqlcmdSub = sqlcmdSub & ",TimeModified"
                                sqlcmdValues = sqlcmdValues & ",@TimeModified"
                            End If

                            If element.EditSequence <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                                sqlcmdSub = sqlcmdSub & ",EditSequence"
                                sqlcmdValues = sqlcmdValues & ",@EditSequence"
                            End If

                            If element.Name <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@Name", element.Name)
                                sqlcmdSub = sqlcmdSub & ",Name"
                                sqlcmdValues = sqlcmdValues & ",@Name"
                            End If


                            If element.BarCodeValue <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@BarCodeValue", element.BarCodeValue)
                                sqlcmdSub = sqlcmdSub & ",BarCodeValue"
                                sqlcmdValues = sqlcmdValues & ",@BarCodeValue"
                            End If

                            If element.IsActive <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                                sqlcmdSub = sqlcmdSub & ",IsActive"
                                sqlcmdValues = sqlcmdValues & ",@IsActive"
                            End If

                            If element.ItemDesc <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@ItemDesc", element.ItemDesc)
                                sqlcmdSub = sqlcmdSub & ",ItemDesc"
                                sqlcmdValues = sqlcmdValues & ",@ItemDesc"
                            End If

                            If element.ExternalGUID <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@ExternalGUID", element.ExternalGUID)
                                sqlcmdSub = sqlcmdSub & ",ExternalGUID"
                                sqlcmdValues = sqlcmdValues & ",@ExternalGUID"
                            End If


                            If element.UserData <> "" Then
                                '.AddWithValue allow Null, .Add(x)=0
                                .Parameters.AddWithValue("@UserData", element.UserData)
                                sqlcmdSub = sqlcmdSub & ",UserData"
                                sqlcmdValues = sqlcmdValues & ",@UserData"
                            End If


                            'Prepare command
                            sqlcmd = sqlcmd & sqlcmdSub.TrimStart(","c) & " ) VALUES ( " & sqlcmdValues.TrimStart(","c) & " )"
                            ' For example, with only ListID and Name set, the text is "INSERT INTO
                            ' itemsalestaxgroup ( ListID,Name ) VALUES ( @ListID,@Name )". If
                            ' every field is empty, both lists are empty, the server rejects the
                            ' statement, and the Catch handles it.
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = sqlcmd
                        End With

                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                    End If
                End If
            Catch ex As Exception
                ' commandSQL may already be disposed if the failure came after execution;
                ' disposing a SqlCommand twice is harmless.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' sqlcmd holds the text built so far, which may be partial if a conversion failed
                ' midway, so the log shows how far the build got.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & element.ListID & ". " & sqlcmd & " " & ex.Message, gMyName, False)
                'Save error to db
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next

        'Add/Delete subtable: We cannot accurately update the sub table. We need to delete and recreate
        If gSupportSubTablesPopulate = True Then
            ' This pass walks the same list again, so it also covers groups whose main row failed
            ' in the first pass.
            For Each element As ItemSalesTaxGroup In _itemSalesTaxGroupList
                'itemSalesTaxRefRetList
                If element.itemSalesTaxRefRetList.Count > 0 Then
                    ' One Try and one transaction cover the delete and every insert for a group.
                    ' A failing insert stops the remaining codes of that group, and the delete and
                    ' the rows already inserted are rolled back.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' The cancel check runs before BEGIN TRANSACTION, so returning here
                            ' never leaves a transaction open.
                            Return
                        Else
                            'Delete record
                            ExecSQLServerTxnText("BEGIN TRANSACTION")
                            ' The old tax code rows for this ListID are removed inside the
                            ' transaction, so a later failed insert brings them back on rollback.
                            DeleteChildRecordFromDB("itemsalestaxrefret", element.ListID)

                            'Add record
                            RaiseEvent StatusEvent("Sending to database: ItemSalesTaxRef")
                            ' cycle and recordInBatch restart for each group, so RecordEvent
                            ' reports progress within the current group rather than across the
                            ' list.
                            Dim cycle As Long = 0
                            Dim recordInBatch As Long = 0
                            recordInBatch = element.itemSalesTaxRefRetList.Count
                            For Each elementR As ItemSalesTaxRefRet In element.itemSalesTaxRefRetList
                                cycle = cycle + 1
                                RaiseEvent RecordEvent(cycle, recordInBatch)
                                sqlcmdSub = ""
                                sqlcmdValues = ""
                                sqlcmd = "INSERT INTO itemsalestaxrefret ( "
                                commandSQL = New SqlCommand
                                With commandSQL
                                    .Parameters.Clear()

                                    ' Same leading-comma pattern as the main insert: only the
                                    ' first column is written bare, and TrimStart fixes the lists
                                    ' when it is missing.
                                    If elementR.ItemSalesTaxRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", elementR.ItemSalesTaxRef_ListID)
                                        sqlcmdSub = sqlcmdSub & "ItemSalesTaxRef_ListID"
                                        sqlcmdValues = sqlcmdValues & "@ItemSalesTaxRef_ListID"
                                    End If

                                    If elementR.ItemSalesTaxRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", elementR.ItemSalesTaxRef_FullName)
                                        sqlcmdSub = sqlcmdSub & ",ItemSalesTaxRef_FullName"
                                        sqlcmdValues = sqlcmdValues & ",@ItemSalesTaxRef_FullName"
                                    End If

                                    If elementR.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", elementR.PARENT_IDKEY)
                                        sqlcmdSub = sqlcmdSub & ",PARENT_IDKEY"
                                        sqlcmdValues = sqlcmdValues & ",@PARENT_IDKEY"
                                    End If


                                    ' A SeqNum of -1 leaves the column out of the insert; any
                                    ' other value is bound as its string form.
                                    If elementR.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", elementR.SeqNum.ToString)
                                        sqlcmdSub = sqlcmdSub & ",SeqNum"
                                        sqlcmdValues = sqlcmdValues & ",@SeqNum"
                                    End If

                                    'Prepare command
                                    sqlcmd = sqlcmd & sqlcmdSub.TrimStart(","c) & " ) VALUES ( " & sqlcmdValues.TrimStart(","c) & " )"
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlcmd
                                End With
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                            Next
                            ' The commit is reached only after every tax code of the group has
                            ' been inserted.
                            ExecSQLServerTxnText("COMMIT TRANSACTION")
                        End If
                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' RollbackSQLServerTxn undoes both the delete and the rows already
                        ' inserted for this group, and then the loop moves on to the next group.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & element.ListID & ". " & sqlcmd & " " & ex.Message, gMyName, False)
                        'Save error to db
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' With no tax codes, the old rows are still deleted, so the table matches the
                    ' group's now-empty list; this delete runs without the cancel check or the
                    ' error handling above.
                    DeleteChildRecordFromDB("itemsalestaxrefret", element.ListID)
                End If
            Next
        End If

        'Add/Update into sql by ListID
        For Each element As ItemSalesTaxGroup In _itemSalesTaxGroupList
            ' Nothing in this pass runs inside a transaction, so each items row is handled on its
            ' own.
            Try
                ' The status is raised before the cancel check here, unlike the first pass.
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                Else
                    'Delete record
                    DeleteListRecordFromDB("items", element.ListID, False)

                    'Add item record
                    sqlcmdSub = ""
                    ' The delete and the insert are separate statements, so if the insert fails
                    ' the old items row is already gone and is not restored.
                    sqlcmdValues = ""
                    sqlcmd = "INSERT INTO items ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If element.ListID <> "" Then
                            '.AddWithValue allow Null, .Add(x)=0
                            .Parameters.AddWithValue("@ListID", element.ListID)
                            sqlcmdSub = sqlcmdSub & "ListID"
                            sqlcmdValues = sqlcmdValues & "@ListID"
                        End If

                        If element.Name <> "" Then
                            '.AddWithValue allow Null, .Add(x)=0
                            .Parameters.AddWithValue("@FullName", element.Name)
                            ' The items table gets the group's Name in its FullName column.
                            sqlcmdSub = sqlcmdSub & ",FullName"
                            sqlcmdValues = sqlcmdValues & ",@FullName"
                        End If

                        '.AddWithValue allow Null, .Add(x)=0
                        .Parameters.AddWithValue("@TableName", TableNameDB)
                        ' TableName is always added, so the column list is never empty; with
                        ' ListID and Name both blank, the leading comma before TableName is
                        ' stripped by TrimStart.
                        sqlcmdSub = sqlcmdSub & ",TableName"
                        sqlcmdValues = sqlcmdValues & ",@TableName"

                        If element.BarCodeValue <> "" Then
                            '.AddWithValue allow Null, .Add(x)=0
                            .Parameters.AddWithValue("@BarCodeValue", element.BarCodeValue)
                            sqlcmdSub = sqlcmdSub & ",BarCodeValue"
                            sqlcmdValues = sqlcmdValues & ",@BarCodeValue"
                        End If

                        If element.ExternalGUID <> "" Then
                            '.AddWithValue allow Null, .Add(x)=0
                            .Parameters.AddWithValue("@ExternalGUID", element.ExternalGUID)
                            sqlcmdSub = sqlcmdSub & ",ExternalGUID"
                            sqlcmdValues = sqlcmdValues & ",@ExternalGUID"
                        End If

                        'Prepare command
                        sqlcmd = sqlcmd & sqlcmdSub.TrimStart(","c) & " ) VALUES ( " & sqlcmdValues.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlcmd
                    End With
                    ' Unlike the first pass, no added or updated counter is changed for items
                    ' rows.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                End If
            Catch ex As Exception
                ' The failing group is logged and recorded through NewError, and the loop
                ' continues with the next group.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & element.ListID & ". " & sqlcmd & " " & ex.Message, gMyName, False)
                'Save error to db
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next

    End Sub


End Class
