' Writes a list of item-payment records into MySQL in two passes over the same list. The first
' pass checks by ListID whether each record is already in the itempayment table. It then runs
' either a parameterized UPDATE or an INSERT, built only from the fields that have values, and
' raises status and progress events as it goes. The second pass calls DeleteListRecordFromDB for
' each ListID and inserts a smaller set of columns into the items table. Both passes share
' oConnMySQL and the commandMySQL field and check gCancel per record. They also log and record
' each failure without stopping the loop.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Partial Public Class ItemPayments


#Region "Populate MySQL db"
    ''' <summary>
    ''' Populates MySQL db
    ''' </summary>
    Private Sub MySQLServerPopulate(_itemPaymentList As List(Of ItemPayment))
        ' The same sqlquery, sqlscript, fields and values are reused for every record in both
        ' loops, so each is reset before it is rebuilt. sqlscript also goes into the error log, so
        ' after a failure the log shows whatever part of the statement had been built by then.
        Dim sqlquery As String = ""
        Dim sqlscript As String = ""
        Dim fields As String = ""
        Dim values As String = ""
        ' count is an Object declared once, outside the loop, starting at 0, and only the
        ' existence check below reassigns it. When that check is skipped, the UPDATE-or-INSERT
        ' choice uses the last value read, which for the first record is 0 and leads to insert.
        Dim count As Object = 0

        ' Each record gets its own Try, so an exception from one record, such as an unparsable
        ' date or a database error, is logged and the loop moves on. A Nothing list raises in the
        ' For Each itself, outside any Try here.
        For Each itemPayment In _itemPaymentList
            Try
                ' Cancellation is checked only at the start of a record, so a record already being
                ' written is finished first. Returning here also skips the whole second pass for
                ' the items table.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' gRecordSent is advanced before the write, so it counts records attempted,
                ' including ones that later fail. Only this first pass advances it, and
                ' RecordEvent reports it against gtotalRecord.
                gRecordSent += 1

                sqlscript = ""
                ' Both events fire for every record before any database work, so listeners see
                ' progress even for records whose write fails.
                RaiseEvent StatusEvent("Sending to database: ItemPayment")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs when any one of these three conditions holds, and VB's
                ' Or evaluates all three operands. When none holds, the database is not asked
                ' about this record.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    sqlquery = "SELECT COUNT(*) FROM itempayment WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(sqlquery, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", itemPayment.ListID)
                    ' ExecuteScalar returns the COUNT(*) result boxed as an Object, and the count
                    ' > 0 test below relies on late-bound numeric comparison. A ListID matching
                    ' one or more rows leads to the UPDATE branch.
                    count = commandMySQL.ExecuteScalar()
                    ' The lookup command is disposed at once so the field can hold the write
                    ' command created next.
                    commandMySQL.Dispose()
                End If

                ' A matching row is updated in place with ListID as the key; otherwise a new row
                ' is inserted. In both branches only non-empty fields are written, so a blank
                ' field never overwrites a stored value on update.
                If count > 0 Then

                    'Update
                    sqlscript = "UPDATE itempayment Set "
                    ' The command starts with no text or connection. Each parameter and its SET
                    ' fragment are added together, so every @name in the text has a matching
                    ' parameter, and the connection and text are attached once the statement is
                    ' complete.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' Every field test here treats Nothing the same as an empty string,
                        ' because VB string comparison does so; either way the column is left out
                        ' of the statement.
                        If itemPayment.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it cannot parse, which abandons
                            ' this record's update and sends control to the Catch below.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemPayment.TimeCreated))
                            ' TimeCreated is the only SET fragment with no leading comma, and
                            ' every later fragment starts with ",". When TimeCreated is absent,
                            ' the leading comma is removed once the list is built. Example: with TimeCreated
                            ' and Name set it becomes "UPDATE itempayment Set
                            ' TimeCreated=@TimeCreated,Name=@Name,LSData=@LSData WHERE
                            ' ListID=@ListID".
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
                            ' Convert.ToBoolean on a string accepts only True or False text,
                            ' ignoring case and surrounding spaces. A value such as 1 throws, and
                            ' the record is skipped through the Catch.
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
                        ' LSData is always written as an empty string on update, so the SET list
                        ' is never empty even when every optional field is blank.
                        .Parameters.AddWithValue("@LSData", "")
                        sqlscript = sqlscript & ",LSData=@LSData"
                        If itemPayment.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemPayment.UserData)
                            sqlscript = sqlscript & ",UserData=@UserData"
                        End If
                        ' If(..., "") passes an empty string when ListID is Nothing, so the key
                        ' parameter always has a value, whereas the lookup above bound ListID as
                        ' given.
                        .Parameters.AddWithValue("@ListID", If(itemPayment.ListID, ""))
                        sqlscript = sqlscript & " WHERE ListID=@ListID"
                        ' Worked example: a record whose only value is ListID gives "UPDATE
                        ' itempayment Set ,LSData=@LSData WHERE ListID=@ListID", and this Replace
                        ' turns it into "UPDATE itempayment Set LSData=@LSData WHERE
                        ' ListID=@ListID". The match depends on the exact text and capitalization
                        ' of the opening fragment, so changing one requires changing the other.
                        sqlscript = sqlscript.Replace("UPDATE itempayment Set ,", "UPDATE itempayment Set ")

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' CommandType.Text sends the assembled string as it stands, and the values
                        ' travel through the named parameters rather than being pasted into the
                        ' SQL.
                        .CommandText = sqlscript
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    ' gRowsUpdated goes up by one per record, not per affected row, and only when
                    ' ExecuteNonQuery did not throw.
                    gRowsUpdated += 1
                Else
                    'insert 
                    fields = ""
                    values = ""

                    sqlscript = "INSERT INTO itempayment ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL

                        .Parameters.Clear()
                        ' ListID is written only when it is non-empty, so an insert can go out
                        ' without the key column.
                        If itemPayment.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", itemPayment.ListID)
                            ' ListID is the only insert column written without a leading comma;
                            ' without ListID the lists' leading comma is trimmed when the statement
                            ' is put together. Example: with ListID and Name set it becomes "INSERT INTO
                            ' itempayment ( ListID,Name ) VALUES ( @ListID,@Name )".
                            fields = fields & "ListID"
                            values = values & "@ListID"
                        End If
                        If itemPayment.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemPayment.TimeCreated))
                            fields = fields & ",TimeCreated"
                            values = values & ",@TimeCreated"
                        End If
                        If itemPayment.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemPayment.TimeModified))
                            fields = fields & ",TimeModified"
                            values = values & ",@TimeModified"
                        End If
                        If itemPayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemPayment.EditSequence)
                            fields = fields & ",EditSequence"
                            values = values & ",@EditSequence"
                        End If
                        If itemPayment.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemPayment.Name)
                            fields = fields & ",Name"
                            values = values & ",@Name"
                        End If
                        If itemPayment.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemPayment.BarCodeValue)
                            fields = fields & ",BarCodeValue"
                            values = values & ",@BarCodeValue"
                        End If
                        If itemPayment.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemPayment.IsActive))
                            fields = fields & ",IsActive"
                            values = values & ",@IsActive"
                        End If
                        If itemPayment.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", itemPayment.ClassRef_ListID)
                            fields = fields & ",ClassRef_ListID"
                            values = values & ",@ClassRef_ListID"
                        End If
                        If itemPayment.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", itemPayment.ClassRef_FullName)
                            fields = fields & ",ClassRef_FullName"
                            values = values & ",@ClassRef_FullName"
                        End If
                        If itemPayment.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemPayment.ItemDesc)
                            fields = fields & ",ItemDesc"
                            values = values & ",@ItemDesc"
                        End If
                        If itemPayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", itemPayment.DepositToAccountRef_ListID)
                            fields = fields & ",DepositToAccountRef_ListID"
                            values = values & ",@DepositToAccountRef_ListID"
                        End If
                        If itemPayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", itemPayment.DepositToAccountRef_FullName)
                            fields = fields & ",DepositToAccountRef_FullName"
                            values = values & ",@DepositToAccountRef_FullName"
                        End If
                        If itemPayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", itemPayment.PaymentMethodRef_ListID)
                            fields = fields & ",PaymentMethodRef_ListID"
                            values = values & ",@PaymentMethodRef_ListID"
                        End If
                        If itemPayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", itemPayment.PaymentMethodRef_FullName)
                            fields = fields & ",PaymentMethodRef_FullName"
                            values = values & ",@PaymentMethodRef_FullName"
                        End If
                        If itemPayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemPayment.ExternalGUID)
                            fields = fields & ",ExternalGUID"
                            values = values & ",@ExternalGUID"
                        End If
                        If itemPayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", itemPayment.CustomField1)
                            fields = fields & ",CustomField1"
                            values = values & ",@CustomField1"
                        End If
                        If itemPayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", itemPayment.CustomField2)
                            fields = fields & ",CustomField2"
                            values = values & ",@CustomField2"
                        End If
                        If itemPayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", itemPayment.CustomField3)
                            fields = fields & ",CustomField3"
                            values = values & ",@CustomField3"
                        End If
                        If itemPayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", itemPayment.CustomField4)
                            fields = fields & ",CustomField4"
                            values = values & ",@CustomField4"
                        End If
                        If itemPayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", itemPayment.CustomField5)
                            fields = fields & ",CustomField5"
                            values = values & ",@CustomField5"
                        End If
                        If itemPayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", itemPayment.CustomField6)
                            fields = fields & ",CustomField6"
                            values = values & ",@CustomField6"
                        End If
                        If itemPayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", itemPayment.CustomField7)
                            fields = fields & ",CustomField7"
                            values = values & ",@CustomField7"
                        End If
                        If itemPayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", itemPayment.CustomField8)
                            fields = fields & ",CustomField8"
                            values = values & ",@CustomField8"
                        End If
                        If itemPayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", itemPayment.CustomField9)
                            fields = fields & ",CustomField9"
                            values = values & ",@CustomField9"
                        End If
                        If itemPayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", itemPayment.CustomField10)
                            fields = fields & ",CustomField10"
                            values = values & ",@CustomField10"
                        End If
                        If itemPayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", itemPayment.CustomField11)
                            fields = fields & ",CustomField11"
                            values = values & ",@CustomField11"
                        End If
                        If itemPayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", itemPayment.CustomField12)
                            fields = fields & ",CustomField12"
                            values = values & ",@CustomField12"
                        End If
                        If itemPayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", itemPayment.CustomField13)
                            fields = fields & ",CustomField13"
                            values = values & ",@CustomField13"
                        End If
                        If itemPayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", itemPayment.CustomField14)
                            fields = fields & ",CustomField14"
                            values = values & ",@CustomField14"
                        End If
                        If itemPayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", itemPayment.CustomField15)
                            fields = fields & ",CustomField15"
                            values = values & ",@CustomField15"
                        End If
                        ' UserData is the last column. Unlike the update branch, this insert
                        ' writes no LSData column, so the statement leaves that column to the
                        ' table.
                        If itemPayment.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemPayment.UserData)
                            fields = fields & ",UserData"
                            values = values & ",@UserData"
                        End If

                        ' TrimStart drops the leading comma left when ListID was absent. Example:
                        ' with only TimeCreated and Name set, fields is ",TimeCreated,Name" and
                        ' the statement becomes "INSERT INTO itempayment ( TimeCreated,Name )
                        ' VALUES ( @TimeCreated,@Name )".
                        sqlscript = sqlscript + fields.TrimStart(","c) & " ) VALUES ( " & values.TrimStart(","c) & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlscript
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    ' Like gRowsUpdated, gRowsAdded counts only statements that completed without
                    ' an exception.
                    gRowsAdded += 1
                End If


            Catch ex As Exception
                ' The log line carries the ListID, the SQL text as far as it was built, and the
                ' exception message, while NewError records the same failure against TableNameQB.
                ' The loop then goes on to the next record.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & itemPayment.ListID & ". " & sqlscript & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            Finally
                ' Finally runs after success, after a caught failure and on the cancel Return, so
                ' the command is released even when an exception skipped the Dispose inside the
                ' Try.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
            End Try
        Next

        ' The second pass starts only after every record has gone through the first, and it takes
        ' every record again, whether or not its itempayment write succeeded. Each record calls
        ' DeleteListRecordFromDB and then inserts a fresh items row.
        For Each itemPayment In _itemPaymentList
            Try
                ' Unlike the first pass, the status event fires before the cancel check and
                ' gRecordSent is not advanced, so the progress count stays at the first pass's
                ' final value.
                RaiseEvent StatusEvent("Sending to database: Item")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' DeleteListRecordFromDB is called with the items table name and this ListID
                ' before the insert is built. An exception from it goes to the Catch and skips
                ' this record's insert.
                DeleteListRecordFromDB("items", itemPayment.ListID, False)

                fields = ""
                values = ""

                sqlscript = "INSERT INTO items ( "
                commandMySQL = New MySqlCommand
                With commandMySQL

                    .Parameters.Clear()
                    If itemPayment.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", itemPayment.ListID)
                        fields = fields & "ListID"
                        values = values & "@ListID"
                    End If
                    If itemPayment.Name <> "" Then
                        ' The payment's Name is stored in the items table's FullName column,
                        ' through the @FullName parameter.
                        .Parameters.AddWithValue("@FullName", itemPayment.Name)
                        fields = fields & ",FullName"
                        values = values & ",@FullName"
                    End If
                    ' TableName is always added, with TableNameDB as its value, so the column list
                    ' is never empty in this pass.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    fields = fields & ",TableName"
                    values = values & ",@TableName"

                    If itemPayment.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", itemPayment.BarCodeValue)
                        fields = fields & ",BarCodeValue"
                        values = values & ",@BarCodeValue"
                    End If
                    If itemPayment.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", itemPayment.ExternalGUID)
                        fields = fields & ",ExternalGUID"
                        values = values & ",@ExternalGUID"
                    End If

                    ' Example: with ListID and Name both empty, fields is ",TableName" and
                    ' TrimStart yields "INSERT INTO items ( TableName ) VALUES ( @TableName )".
                    ' With both present it is "INSERT INTO items ( ListID,FullName,TableName )
                    ' VALUES ( @ListID,@FullName,@TableName )".
                    sqlscript = sqlscript + fields.TrimStart(","c) & " ) VALUES ( " & values.TrimStart(","c) & " )"

                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = sqlscript
                End With

                ' No counter is advanced for these inserts, so gRowsAdded and gRowsUpdated reflect
                ' only the itempayment table.
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()

            Catch ex As Exception
                ' This pass has no Finally, so the command is disposed here on failure, just as
                ' after ExecuteNonQuery on success. The log and NewError calls match the first
                ' pass, and the loop continues with the next record.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & itemPayment.ListID & ". " & sqlscript & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next

    End Sub
#End Region

End Class
