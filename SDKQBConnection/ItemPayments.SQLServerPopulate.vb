' Copies a list of item payment records into SQL Server through the shared connection oConnSQL, in
' two passes over the same list. The first pass writes each record to the itempayment table: it
' updates the row whose ListID matches when the existence count is above zero and inserts a new
' row otherwise. Each statement names only the fields that are not empty, and every value is bound
' as a parameter. The second pass calls DeleteListRecordFromDB for each ListID in the items table,
' then inserts a short items row holding the ListID, name, TableNameDB, bar code and external
' GUID. Progress goes out through StatusEvent and RecordEvent, and gCancel is checked before every
' item in both passes. A failure on one item is logged and recorded with NewError, and the loop
' moves on to the next item.
Option Explicit On
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Partial Public Class ItemPayments

#Region "DB"

    ''' <summary>
    ''' Nothing is returned; results show up only as table rows, the shared counters and the raised
    ''' events. An empty list runs neither loop body and raises no events. Both passes reuse the
    ''' shared field commandSQL for every statement rather than a local command, so each Catch can
    ''' dispose whatever command the failing step had created.
    ''' </summary>
    Private Sub SQLServerPopulate(_itemPaymentList As List(Of ItemPayment))
        Dim sSql As String = ""
        Dim sqlscript As String = ""
        ' sField and sValue are used only on the two INSERT paths, where they hold the column list
        ' and the matching parameter list.
        Dim sField As String = ""
        Dim sValue As String = ""
        ' Declared as Object so it can take whatever ExecuteScalar returns; COUNT(*) gives an
        ' Int32, which the branch below compares with 0 through late binding. It starts at 0 once
        ' and is not reset for each item.
        Dim rowcount As Object = 0

        For Each itemPayment In _itemPaymentList
            Try
                ' Checked before any work on the item, so a cancel request stops the run between
                ' items and never inside a statement. Exit Sub also skips the whole items pass, so
                ' a cancel during this first pass means this method writes nothing to the items
                ' table.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent counts items attempted and goes up before the write, so it also
                ' counts items whose write later fails; gRowsUpdated and gRowsAdded count only
                ' successful writes.
                gRecordSent += 1
                ' Cleared for each item so the error log of a failing item never shows the
                ' previous item's SQL.
                sqlscript = ""
                RaiseEvent StatusEvent("Sending to database: ItemPayment")
                ' With gRecordSent at 4 before this item, RecordEvent sends 5 together with
                ' gtotalRecord.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'check if the record already exist
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The existence check by ListID runs only when gSupportUserDataField is true,
                    ' gAppendData is empty or a refresh is writing.
                    sSql = "SELECT COUNT(*) FROM itempayment WHERE ListID = @ListID"
                    ' Counts the rows with this ListID. A Nothing ListID is sent as an empty
                    ' string, so the parameter always has a value.
                    commandSQL = New SqlClient.SqlCommand(sSql, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(itemPayment.ListID, ""))
                    rowcount = commandSQL.ExecuteScalar()
                    ' Disposed right away; the UPDATE or INSERT below builds its own command.
                    commandSQL.Dispose()
                End If

                ' Any count above zero takes the UPDATE path, and if several rows already share
                ' the ListID, the UPDATE changes all of them. When the check above did not run,
                ' rowcount still holds 0, or the count left by an earlier item in this loop.
                If rowcount > 0 Then
                    'UPDATE
                    sqlscript = "UPDATE itempayment Set "
                    ' A field is added only when it is not empty, so the UPDATE leaves a stored
                    ' column alone when the incoming field is blank and can never clear a column
                    ' back to empty. In VB a String that is Nothing compares equal to "", so unset
                    ' fields are skipped the same way.
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        If itemPayment.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the text with the current culture. Text it
                            ' cannot parse throws FormatException, which sends the whole item to
                            ' the Catch before anything is written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemPayment.TimeCreated))
                            ' This is the only SET clause with no leading comma. Every clause
                            ' after it starts with a comma; without this one, the leading comma is
                            ' removed once the list is built.
                            sqlscript = sqlscript & "TimeCreated=@TimeCreated"
                        End If
                        If itemPayment.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemPayment.TimeModified))
                            sqlscript = sqlscript & ",TimeModified=@TimeModified"
                        End If
                        If itemPayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemPayment.EditSequence)
                            sqlscript = sqlscript & ",EditSequence=@EditSequence"
                        End If
                        If itemPayment.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemPayment.Name)
                            sqlscript = sqlscript & ",Name=@Name"
                        End If
                        If itemPayment.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemPayment.BarCodeValue)
                            sqlscript = sqlscript & ",BarCodeValue=@BarCodeValue"
                        End If
                        If itemPayment.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only true or false text, in any letter
                            ' case. Text such as 1 or Y throws, and the item goes to the Catch
                            ' unwritten.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemPayment.IsActive))
                            sqlscript = sqlscript & ",IsActive=@IsActive"
                        End If
                        If itemPayment.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", itemPayment.ClassRef_ListID)
                            sqlscript = sqlscript & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If itemPayment.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", itemPayment.ClassRef_FullName)
                            sqlscript = sqlscript & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If itemPayment.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemPayment.ItemDesc)
                            sqlscript = sqlscript & ",ItemDesc=@ItemDesc"
                        End If
                        If itemPayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", itemPayment.DepositToAccountRef_ListID)
                            sqlscript = sqlscript & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If
                        If itemPayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", itemPayment.DepositToAccountRef_FullName)
                            sqlscript = sqlscript & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If
                        If itemPayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", itemPayment.PaymentMethodRef_ListID)
                            sqlscript = sqlscript & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If
                        If itemPayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", itemPayment.PaymentMethodRef_FullName)
                            sqlscript = sqlscript & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If
                        If itemPayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemPayment.ExternalGUID)
                            sqlscript = sqlscript & ",ExternalGUID=@ExternalGUID"
                        End If
                        If itemPayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", itemPayment.CustomField1)
                            sqlscript = sqlscript & ",CustomField1=@CustomField1"
                        End If
                        If itemPayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", itemPayment.CustomField2)
                            sqlscript = sqlscript & ",CustomField2=@CustomField2"
                        End If
                        If itemPayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", itemPayment.CustomField3)
                            sqlscript = sqlscript & ",CustomField3=@CustomField3"
                        End If
                        If itemPayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", itemPayment.CustomField4)
                            sqlscript = sqlscript & ",CustomField4=@CustomField4"
                        End If
                        If itemPayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", itemPayment.CustomField5)
                            sqlscript = sqlscript & ",CustomField5=@CustomField5"
                        End If
                        If itemPayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", itemPayment.CustomField6)
                            sqlscript = sqlscript & ",CustomField6=@CustomField6"
                        End If
                        If itemPayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", itemPayment.CustomField7)
                            sqlscript = sqlscript & ",CustomField7=@CustomField7"
                        End If
                        If itemPayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", itemPayment.CustomField8)
                            sqlscript = sqlscript & ",CustomField8=@CustomField8"
                        End If
                        If itemPayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", itemPayment.CustomField9)
                            sqlscript = sqlscript & ",CustomField9=@CustomField9"
                        End If
                        If itemPayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", itemPayment.CustomField10)
                            sqlscript = sqlscript & ",CustomField10=@CustomField10"
                        End If
                        If itemPayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", itemPayment.CustomField11)
                            sqlscript = sqlscript & ",CustomField11=@CustomField11"
                        End If
                        If itemPayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", itemPayment.CustomField12)
                            sqlscript = sqlscript & ",CustomField12=@CustomField12"
                        End If
                        If itemPayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", itemPayment.CustomField13)
                            sqlscript = sqlscript & ",CustomField13=@CustomField13"
                        End If
                        If itemPayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", itemPayment.CustomField14)
                            sqlscript = sqlscript & ",CustomField14=@CustomField14"
                        End If
                        If itemPayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", itemPayment.CustomField15)
                            sqlscript = sqlscript & ",CustomField15=@CustomField15"
                        End If

                        'LS data
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is always part of the UPDATE and is always set to an empty
                        ' string, so every update clears it, while the INSERT below never names
                        ' that column. Because this clause always exists, the SET list is never
                        ' empty.
                        sqlscript = sqlscript & ",LSData=@LSData"
                        ' Example: with TimeCreated empty and only Name set, the text is "UPDATE
                        ' itempayment Set ,Name=@Name,LSData=@LSData" and becomes "UPDATE
                        ' itempayment Set Name=@Name,LSData=@LSData". The match is exact,
                        ' including the capital S in Set, so any change to the opening text above
                        ' must be made here too.
                        sqlscript = sqlscript.Replace("UPDATE itempayment Set ,", "UPDATE itempayment Set ")

                        ' Appended after the comma cleanup. This still works because the LSData
                        ' clause always comes before it.
                        If itemPayment.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemPayment.UserData)
                            sqlscript = sqlscript & ",UserData=@UserData"
                        End If

                        ' ListID goes only into the WHERE clause, never into the SET list, so the
                        ' row's key is not changed. Nothing becomes an empty string here, as in
                        ' the count query.
                        .Parameters.AddWithValue("@ListID", If(itemPayment.ListID, ""))
                        sqlscript = sqlscript & " WHERE ListID=@ListID"

                        ' The command was created without a connection; it gets one here, after
                        ' all parameters are added.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlscript
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    ' Goes up by one per item once ExecuteNonQuery returns, whatever row count it
                    ' reports, so an update that touches several duplicate rows still counts once.
                    gRowsUpdated += 1
                Else
                    'INSERT
                    sField = ""
                    sValue = ""
                    ' The column list in sField and the value list in sValue are built in step,
                    ' one name and one @parameter for each non-empty field, so their positions
                    ' always match. ListID is the only entry without a leading comma.
                    sqlscript = "INSERT INTO itempayment ( "
                    ' A fresh command is needed because the count command above was already
                    ' disposed.
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        ' An empty ListID is left out of the insert entirely, unlike the count
                        ' query and the UPDATE, which send it as an empty string.
                        If itemPayment.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", itemPayment.ListID)
                            sField = sField & "ListID"
                            sValue = sValue & "@ListID"
                        End If
                        If itemPayment.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemPayment.TimeCreated))
                            sField = sField & ",TimeCreated"
                            sValue = sValue & ",@TimeCreated"
                        End If
                        If itemPayment.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemPayment.TimeModified))
                            sField = sField & ",TimeModified"
                            sValue = sValue & ",@TimeModified"
                        End If
                        If itemPayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemPayment.EditSequence)
                            sField = sField & ",EditSequence"
                            sValue = sValue & ",@EditSequence"
                        End If
                        If itemPayment.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemPayment.Name)
                            sField = sField & ",Name"
                            sValue = sValue & ",@Name"
                        End If
                        If itemPayment.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemPayment.BarCodeValue)
                            sField = sField & ",BarCodeValue"
                            sValue = sValue & ",@BarCodeValue"
                        End If
                        If itemPayment.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemPayment.IsActive))
                            sField = sField & ",IsActive"
                            sValue = sValue & ",@IsActive"
                        End If
                        If itemPayment.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", itemPayment.ClassRef_ListID)
                            sField = sField & ",ClassRef_ListID"
                            sValue = sValue & ",@ClassRef_ListID"
                        End If
                        If itemPayment.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", itemPayment.ClassRef_FullName)
                            sField = sField & ",ClassRef_FullName"
                            sValue = sValue & ",@ClassRef_FullName"
                        End If
                        If itemPayment.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemPayment.ItemDesc)
                            sField = sField & ",ItemDesc"
                            sValue = sValue & ",@ItemDesc"
                        End If
                        If itemPayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", itemPayment.DepositToAccountRef_ListID)
                            sField = sField & ",DepositToAccountRef_ListID"
                            sValue = sValue & ",@DepositToAccountRef_ListID"
                        End If
                        If itemPayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", itemPayment.DepositToAccountRef_FullName)
                            sField = sField & ",DepositToAccountRef_FullName"
                            sValue = sValue & ",@DepositToAccountRef_FullName"
                        End If
                        If itemPayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", itemPayment.PaymentMethodRef_ListID)
                            sField = sField & ",PaymentMethodRef_ListID"
                            sValue = sValue & ",@PaymentMethodRef_ListID"
                        End If
                        If itemPayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", itemPayment.PaymentMethodRef_FullName)
                            sField = sField & ",PaymentMethodRef_FullName"
                            sValue = sValue & ",@PaymentMethodRef_FullName"
                        End If
                        If itemPayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemPayment.ExternalGUID)
                            sField = sField & ",ExternalGUID"
                            sValue = sValue & ",@ExternalGUID"
                        End If
                        If itemPayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", itemPayment.CustomField1)
                            sField = sField & ",CustomField1"
                            sValue = sValue & ",@CustomField1"
                        End If
                        If itemPayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", itemPayment.CustomField2)
                            sField = sField & ",CustomField2"
                            sValue = sValue & ",@CustomField2"
                        End If
                        If itemPayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", itemPayment.CustomField3)
                            sField = sField & ",CustomField3"
                            sValue = sValue & ",@CustomField3"
                        End If
                        If itemPayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", itemPayment.CustomField4)
                            sField = sField & ",CustomField4"
                            sValue = sValue & ",@CustomField4"
                        End If
                        If itemPayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", itemPayment.CustomField5)
                            sField = sField & ",CustomField5"
                            sValue = sValue & ",@CustomField5"
                        End If
                        If itemPayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", itemPayment.CustomField6)
                            sField = sField & ",CustomField6"
                            sValue = sValue & ",@CustomField6"
                        End If
                        If itemPayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", itemPayment.CustomField7)
                            sField = sField & ",CustomField7"
                            sValue = sValue & ",@CustomField7"
                        End If
                        If itemPayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", itemPayment.CustomField8)
                            sField = sField & ",CustomField8"
                            sValue = sValue & ",@CustomField8"
                        End If
                        If itemPayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", itemPayment.CustomField9)
                            sField = sField & ",CustomField9"
                            sValue = sValue & ",@CustomField9"
                        End If
                        If itemPayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", itemPayment.CustomField10)
                            sField = sField & ",CustomField10"
                            sValue = sValue & ",@CustomField10"
                        End If
                        If itemPayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", itemPayment.CustomField11)
                            sField = sField & ",CustomField11"
                            sValue = sValue & ",@CustomField11"
                        End If
                        If itemPayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", itemPayment.CustomField12)
                            sField = sField & ",CustomField12"
                            sValue = sValue & ",@CustomField12"
                        End If
                        If itemPayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", itemPayment.CustomField13)
                            sField = sField & ",CustomField13"
                            sValue = sValue & ",@CustomField13"
                        End If
                        If itemPayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", itemPayment.CustomField14)
                            sField = sField & ",CustomField14"
                            sValue = sValue & ",@CustomField14"
                        End If
                        If itemPayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", itemPayment.CustomField15)
                            sField = sField & ",CustomField15"
                            sValue = sValue & ",@CustomField15"
                        End If

                        ' UserData is the only field added after the custom fields. LSData is
                        ' never named here, so an inserted row gets whatever the table gives an
                        ' omitted column.
                        If itemPayment.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemPayment.UserData)
                            sField = sField & ",UserData"
                            sValue = sValue & ",@UserData"
                        End If

                        ' Example: with ListID empty, Name "A" and IsActive "true", sField is
                        ' ",Name,IsActive", trimmed to "Name,IsActive", and sValue is trimmed to
                        ' "@Name,@IsActive". If every field is empty, the statement reads "INSERT
                        ' INTO itempayment (  ) VALUES (  )", SQL Server rejects it, and the item
                        ' lands in the Catch.
                        sqlscript = sqlscript & sField.TrimStart(","c) & " ) VALUES ( " & sValue.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlscript
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    ' Counted only after ExecuteNonQuery returns, so a failed insert adds nothing.
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandSQL may be the count command, the UPDATE or the INSERT, depending on
                ' where the failure came from. It is disposed here because the failing step
                ' skipped the Dispose that follows the execute. The item stays unwritten and the
                ' loop continues with the next one.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                'log
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & itemPayment.ListID & ". " & sqlscript & " " & ex.Message, gMyName, False)

                'record error
                ' The recorded error names TableNameQB but not the ListID. The log line above
                ' carries the ListID and the SQL text. If the failure happens in the existence
                ' check, that text is empty because sqlscript was reset when this item started.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next

        'insert commun field into tables Item
        For Each itemPayment In _itemPaymentList
            ' Runs over the whole list again, including items whose first-pass write failed. The
            ' item's outcome in the first pass has no effect on this pass.
            Try
                ' Here the status is raised before the cancel check. This pass raises no
                ' RecordEvent and changes no counter, so the progress figures reflect only the
                ' first pass.
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Called with the items table and this ListID, separately from the insert that
                ' follows. If the call throws, the Catch skips the insert for this item.
                DeleteListRecordFromDB("items", itemPayment.ListID, False)

                ' sField, sValue and sqlscript are reset because they still hold the last
                ' statement built in the first pass.
                sField = ""
                sValue = ""
                sqlscript = "INSERT INTO items ( "
                commandSQL = New SqlCommand()
                With commandSQL
                    .Parameters.Clear()

                    ' As in the itempayment INSERT, an empty ListID is left out, and TrimStart
                    ' removes the comma that the next column then carries.
                    If itemPayment.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", itemPayment.ListID)
                        sField = sField & "ListID"
                        sValue = sValue & "@ListID"
                    End If
                    If itemPayment.Name <> "" Then
                        ' The item's Name is stored in the FullName column. This insert can write
                        ' only ListID, FullName, TableName, BarCodeValue and ExternalGUID.
                        .Parameters.AddWithValue("@FullName", itemPayment.Name)
                        sField = sField & ",FullName"
                        sValue = sValue & ",@FullName"
                    End If

                    ' TableName is always written, with TableNameDB, so the items insert never has
                    ' an empty column list. Its leading comma is trimmed when ListID and Name are
                    ' both empty.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sField = sField & ",TableName"
                    sValue = sValue & ",@TableName"

                    If itemPayment.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", itemPayment.BarCodeValue)
                        sField = sField & ",BarCodeValue"
                        sValue = sValue & ",@BarCodeValue"
                    End If
                    If itemPayment.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", itemPayment.ExternalGUID)
                        sField = sField & ",ExternalGUID"
                        sValue = sValue & ",@ExternalGUID"
                    End If
                    ' Example: with ListID "X" and Name, BarCodeValue and ExternalGUID all empty,
                    ' the text is "INSERT INTO items ( ListID,TableName ) VALUES (
                    ' @ListID,@TableName )".
                    sqlscript = sqlscript & sField.TrimStart(","c) & " ) VALUES ( " & sValue.TrimStart(","c) & " )"
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = sqlscript
                End With

                ' No counter goes up for items rows. Only the error path below reports anything
                ' for this pass.
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            Catch ex As Exception
                ' The recorded error uses TableNameQB and the same message text as the first pass,
                ' so a NewError entry alone cannot tell an items failure from an itempayment
                ' failure. The log line carries the items SQL, which tells them apart.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                'log
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & itemPayment.ListID & ". " & sqlscript & " " & ex.Message, gMyName, False)

                'record error
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next

    End Sub

#End Region

End Class
