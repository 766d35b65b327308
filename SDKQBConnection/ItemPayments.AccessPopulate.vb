' Copies a list of ItemPayment records into an Access database over the shared oConnAccess
' connection, in two passes. The first pass writes each record to the itempayment table. When a
' count by ListID is taken and finds a row, it builds a parameterized UPDATE; otherwise it builds
' an INSERT, binding only the string fields that are not empty. The second pass writes a smaller
' row per record into the items table, after calling DeleteListRecordFromDB for that ListID. Both
' passes share the commandAccess field, check gCancel before each record, raise StatusEvent for
' progress, and log each failing record, so one bad record does not stop the rest.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml.XPath
Imports System.Data


Partial Public Class ItemPayments

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '||                                                                                                                                              ||
    '||    ItemPayment TABLE FUNCTIONS                                                                                                                ||
    '||                                                                                                                                              ||
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' Function: AccessPopulate
    ' Description: Adds ItemPayment records to the Access database.  
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Sub AccessPopulate(_itemPaymentList As List(Of ItemPayment))
        ' Sql, SSql and VSql are reused across both loops and every record, so each is reset
        ' before it is built again for a new record.
        Dim CountSql As String = ""
        Dim Sql As String = ""
        Dim SSql As String = ""
        Dim VSql As String = ""
        ' checkRows is an Object because ExecuteScalar returns Object, and with Option Strict Off
        ' the test checkRows > 0 is resolved at run time. It is declared outside the loop and
        ' starts at 0. When no count is taken, the first record goes to the INSERT branch, and
        ' later records reuse whatever the last count returned.
        Dim checkRows As Object = 0

        ' Each record is handled inside its own Try. A failure, such as a date string that
        ' Convert.ToDateTime cannot parse, skips only that record and the loop goes on to the
        ' next.
        For Each itemPayment As ItemPayment In _itemPaymentList

            Try
                ' Cancellation is checked before any work is done for the record. Return leaves
                ' the whole method, so the items pass below is skipped too, while rows already
                ' written stay in the database.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' gRecordSent counts records attempted, not records written. It is incremented
                ' before any database call, so a record that later fails is still counted in the
                ' progress that RecordEvent reports against gtotalRecord.
                gRecordSent += 1  'increment how many records sent so far
                ' Sql is cleared so that, if the count query fails, the error log in the Catch
                ' shows no statement left over from the previous record.
                Sql = ""
                RaiseEvent StatusEvent("Sending to database: ItemPayment")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when one of these three global flags holds.
                ' Otherwise no query is made and checkRows keeps its earlier value.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    CountSql = "SELECT COUNT(*) FROM itempayment" & " WHERE " & "ListID = @ListID"
                    commandAccess = New OleDbCommand(CountSql, oConnAccess)
                    ' If(ListID, "") turns a Nothing ListID into an empty string, so the parameter
                    ' always has a value and the count then looks for rows whose ListID is empty.
                    commandAccess.Parameters.AddWithValue("@ListID", If(itemPayment.ListID, ""))

                    ' ExecuteScalar returns the single COUNT(*) value. Any count above zero picks
                    ' the UPDATE branch, and its WHERE clause then touches every row with this
                    ' ListID, duplicates included.
                    checkRows = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If
                If checkRows > 0 Then 'record exists or we're appending data, update the record
                    ' The UPDATE text is built by appending ",Column=@Column" for each field that
                    ' has a value. OleDbCommand binds parameters by position, not by name, so each
                    ' AddWithValue must come in the same order as its placeholder in the text.
                    ' Every block below adds its parameter and its text together to keep that
                    ' order.
                    Sql = "UPDATE itempayment" & " Set "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' Fields holding an empty string are left out of the SET list entirely. An
                        ' update therefore never blanks an existing column; it only overwrites the
                        ' columns for which the record carries a value.
                        If itemPayment.TimeCreated <> "" Then
                            ' TimeCreated and TimeModified are converted from strings to DateTime
                            ' before binding. A string that cannot be parsed throws here and sends
                            ' the whole record to the Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemPayment.TimeCreated))
                            Sql = Sql & ",TimeCreated=@TimeCreated"
                        End If

                        If itemPayment.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemPayment.TimeModified))
                            Sql = Sql & ",TimeModified=@TimeModified"
                        End If

                        If itemPayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemPayment.EditSequence)
                            Sql = Sql & ",EditSequence=@EditSequence"
                        End If

                        If itemPayment.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemPayment.Name)
                            Sql = Sql & ",Name=@Name"
                        End If


                        If itemPayment.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemPayment.BarCodeValue)
                            Sql = Sql & ",BarCodeValue=@BarCodeValue"
                        End If

                        If itemPayment.IsActive <> "" Then
                            ' IsActive goes through Convert.ToBoolean, which accepts text such as
                            ' "true" or "False". Any other text throws, and the record is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemPayment.IsActive))
                            Sql = Sql & ",IsActive=@IsActive"
                        End If

                        If itemPayment.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", itemPayment.ClassRef_ListID)
                            Sql = Sql & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If itemPayment.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", itemPayment.ClassRef_FullName)
                            Sql = Sql & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        If itemPayment.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemPayment.ItemDesc)
                            Sql = Sql & ",ItemDesc=@ItemDesc"
                        End If

                        If itemPayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", itemPayment.DepositToAccountRef_ListID)
                            Sql = Sql & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If

                        If itemPayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", itemPayment.DepositToAccountRef_FullName)
                            Sql = Sql & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If

                        If itemPayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", itemPayment.PaymentMethodRef_ListID)
                            Sql = Sql & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If

                        If itemPayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", itemPayment.PaymentMethodRef_FullName)
                            Sql = Sql & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If

                        If itemPayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemPayment.ExternalGUID)
                            Sql = Sql & ",ExternalGUID=@ExternalGUID"
                        End If

                        If itemPayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", itemPayment.CustomField1)
                            Sql = Sql & ",CustomField1=@CustomField1"
                        End If

                        If itemPayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", itemPayment.CustomField2)
                            Sql = Sql & ",CustomField2=@CustomField2"
                        End If

                        If itemPayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", itemPayment.CustomField3)
                            Sql = Sql & ",CustomField3=@CustomField3"
                        End If

                        If itemPayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", itemPayment.CustomField4)
                            Sql = Sql & ",CustomField4=@CustomField4"
                        End If

                        If itemPayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", itemPayment.CustomField5)
                            Sql = Sql & ",CustomField5=@CustomField5"
                        End If

                        If itemPayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", itemPayment.CustomField6)
                            Sql = Sql & ",CustomField6=@CustomField6"
                        End If

                        If itemPayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", itemPayment.CustomField7)
                            Sql = Sql & ",CustomField7=@CustomField7"
                        End If

                        If itemPayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", itemPayment.CustomField8)
                            Sql = Sql & ",CustomField8=@CustomField8"
                        End If

                        If itemPayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", itemPayment.CustomField9)
                            Sql = Sql & ",CustomField9=@CustomField9"
                        End If

                        If itemPayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", itemPayment.CustomField10)
                            Sql = Sql & ",CustomField10=@CustomField10"
                        End If

                        If itemPayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", itemPayment.CustomField11)
                            Sql = Sql & ",CustomField11=@CustomField11"
                        End If

                        If itemPayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", itemPayment.CustomField12)
                            Sql = Sql & ",CustomField12=@CustomField12"
                        End If

                        If itemPayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", itemPayment.CustomField13)
                            Sql = Sql & ",CustomField13=@CustomField13"
                        End If

                        If itemPayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", itemPayment.CustomField14)
                            Sql = Sql & ",CustomField14=@CustomField14"
                        End If

                        If itemPayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", itemPayment.CustomField15)
                            Sql = Sql & ",CustomField15=@CustomField15"
                        End If

                        ' LSData is always set, to an empty string. This keeps at least one
                        ' assignment in the SET list even when every optional field above is
                        ' empty.
                        .Parameters.AddWithValue("@LSData", "")
                        Sql = Sql & ",LSData=@LSData"
                        ' Every assignment was appended with a leading comma, so the first one
                        ' follows " Set ,", and the Replace removes that comma. With only Name
                        ' set, "UPDATE itempayment Set ,Name=@Name,LSData=@LSData" becomes "UPDATE
                        ' itempayment Set Name=@Name,LSData=@LSData".
                        Sql = Sql.Replace(" Set ,", " Set ")

                        ' UserData is appended after the Replace. Its leading comma is correct
                        ' here because LSData is already in the list ahead of it.
                        If itemPayment.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemPayment.UserData)
                            Sql = Sql & ",UserData=@UserData"
                        End If

                        ' ListID is bound last because its placeholder comes last in the text, in
                        ' the WHERE clause. It uses the same If(...) default as the count query,
                        ' so both lookups match on the same value.
                        .Parameters.AddWithValue("@ListID", If(itemPayment.ListID, ""))
                        Sql = Sql & " WHERE ListID=@ListID"

                        ' The command was created without a connection. The shared Access
                        ' connection and the finished text are attached only now, after every
                        ' parameter is in place.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    ' gRowsUpdated rises by exactly one per record once ExecuteNonQuery returns,
                    ' whether the WHERE clause matched one row or several.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else 'record does not exist, insert the record
                    ' SSql collects the column list and VSql the matching placeholders. Both still
                    ' hold the previous record's text, so they are cleared first.
                    SSql = ""
                    VSql = ""
                    Sql = "INSERT INTO itempayment" & " ( "

                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is the only field appended without a leading comma. When ListID
                        ' is absent, the first field appended starts with a comma, which the
                        ' TrimStart below removes.
                        If itemPayment.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", itemPayment.ListID)
                            SSql = SSql & "ListID"
                            VSql = VSql & "@ListID"
                        End If

                        ' As in the UPDATE branch, the two dates are parsed before binding, and a
                        ' bad string sends the record to the Catch before anything is inserted.
                        If itemPayment.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemPayment.TimeCreated))
                            SSql = SSql & ",TimeCreated"
                            VSql = VSql & ",@TimeCreated"
                        End If

                        If itemPayment.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemPayment.TimeModified))
                            SSql = SSql & ",TimeModified"
                            VSql = VSql & ",@TimeModified"
                        End If

                        If itemPayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemPayment.EditSequence)
                            SSql = SSql & ",EditSequence"
                            VSql = VSql & ",@EditSequence"
                        End If

                        If itemPayment.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemPayment.Name)
                            SSql = SSql & ",Name"
                            VSql = VSql & ",@Name"
                        End If


                        If itemPayment.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemPayment.BarCodeValue)
                            SSql = SSql & ",BarCodeValue"
                            VSql = VSql & ",@BarCodeValue"
                        End If

                        If itemPayment.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemPayment.IsActive))
                            SSql = SSql & ",IsActive"
                            VSql = VSql & ",@IsActive"
                        End If

                        If itemPayment.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", itemPayment.ClassRef_ListID)
                            SSql = SSql & ",ClassRef_ListID"
                            VSql = VSql & ",@ClassRef_ListID"
                        End If

                        If itemPayment.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", itemPayment.ClassRef_FullName)
                            SSql = SSql & ",ClassRef_FullName"
                            VSql = VSql & ",@ClassRef_FullName"
                        End If

                        If itemPayment.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemPayment.ItemDesc)
                            SSql = SSql & ",ItemDesc"
                            VSql = VSql & ",@ItemDesc"
                        End If

                        If itemPayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", itemPayment.DepositToAccountRef_ListID)
                            SSql = SSql & ",DepositToAccountRef_ListID"
                            VSql = VSql & ",@DepositToAccountRef_ListID"
                        End If

                        If itemPayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", itemPayment.DepositToAccountRef_FullName)
                            SSql = SSql & ",DepositToAccountRef_FullName"
                            VSql = VSql & ",@DepositToAccountRef_FullName"
                        End If

                        If itemPayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", itemPayment.PaymentMethodRef_ListID)
                            SSql = SSql & ",PaymentMethodRef_ListID"
                            VSql = VSql & ",@PaymentMethodRef_ListID"
                        End If

                        If itemPayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", itemPayment.PaymentMethodRef_FullName)
                            SSql = SSql & ",PaymentMethodRef_FullName"
                            VSql = VSql & ",@PaymentMethodRef_FullName"
                        End If

                        If itemPayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemPayment.ExternalGUID)
                            SSql = SSql & ",ExternalGUID"
                            VSql = VSql & ",@ExternalGUID"
                        End If

                        If itemPayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", itemPayment.CustomField1)
                            SSql = SSql & ",CustomField1"
                            VSql = VSql & ",@CustomField1"
                        End If

                        If itemPayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", itemPayment.CustomField2)
                            SSql = SSql & ",CustomField2"
                            VSql = VSql & ",@CustomField2"
                        End If

                        If itemPayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", itemPayment.CustomField3)
                            SSql = SSql & ",CustomField3"
                            VSql = VSql & ",@CustomField3"
                        End If

                        If itemPayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", itemPayment.CustomField4)
                            SSql = SSql & ",CustomField4"
                            VSql = VSql & ",@CustomField4"
                        End If

                        If itemPayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", itemPayment.CustomField5)
                            SSql = SSql & ",CustomField5"
                            VSql = VSql & ",@CustomField5"
                        End If

                        If itemPayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", itemPayment.CustomField6)
                            SSql = SSql & ",CustomField6"
                            VSql = VSql & ",@CustomField6"
                        End If

                        If itemPayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", itemPayment.CustomField7)
                            SSql = SSql & ",CustomField7"
                            VSql = VSql & ",@CustomField7"
                        End If

                        If itemPayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", itemPayment.CustomField8)
                            SSql = SSql & ",CustomField8"
                            VSql = VSql & ",@CustomField8"
                        End If

                        If itemPayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", itemPayment.CustomField9)
                            SSql = SSql & ",CustomField9"
                            VSql = VSql & ",@CustomField9"
                        End If

                        If itemPayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", itemPayment.CustomField10)
                            SSql = SSql & ",CustomField10"
                            VSql = VSql & ",@CustomField10"
                        End If

                        If itemPayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", itemPayment.CustomField11)
                            SSql = SSql & ",CustomField11"
                            VSql = VSql & ",@CustomField11"
                        End If

                        If itemPayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", itemPayment.CustomField12)
                            SSql = SSql & ",CustomField12"
                            VSql = VSql & ",@CustomField12"
                        End If

                        If itemPayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", itemPayment.CustomField13)
                            SSql = SSql & ",CustomField13"
                            VSql = VSql & ",@CustomField13"
                        End If

                        If itemPayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", itemPayment.CustomField14)
                            SSql = SSql & ",CustomField14"
                            VSql = VSql & ",@CustomField14"
                        End If

                        If itemPayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", itemPayment.CustomField15)
                            SSql = SSql & ",CustomField15"
                            VSql = VSql & ",@CustomField15"
                        End If

                        ' Unlike the UPDATE branch, the INSERT writes no LSData column, so that
                        ' column gets whatever the table supplies for an omitted column.
                        If itemPayment.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemPayment.UserData)
                            SSql = SSql & ",UserData"
                            VSql = VSql & ",@UserData"
                        End If

                        ' Both lists are trimmed of one leading comma and wrapped into the final
                        ' statement. For example, no ListID, Name "Cash" and IsActive "true" give
                        ' SSql ",Name,IsActive" and VSql ",@Name,@IsActive". The statement becomes
                        ' "INSERT INTO itempayment ( Name,IsActive ) VALUES ( @Name,@IsActive )",
                        ' with parameters added in column order as positional binding requires.
                        Sql = Sql & SSql.TrimStart(","c) & " ) VALUES ( " & VSql.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    ' The insert runs here, and gRowsAdded is incremented only after
                    ' ExecuteNonQuery returns, so a failed insert is not counted.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded += 1
                End If
            Catch e As Exception
                ' The log entry carries the ListID and the statement text as far as it was built,
                ' which shows which record failed. NewError then records the failure under
                ' TableNameQB.
                glog.LogEntry(gError, "Error Populating Access db. " & "ListID:" & itemPayment.ListID & ". " & Sql & " " & e.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", e.Message, "", Nothing)
                ' The command is disposed here as well, because an exception thrown before the
                ' Dispose call in the Try would otherwise leave it undisposed. The field still
                ' refers to that command until the next New OleDbCommand replaces it.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
            End Try
        Next

        ' The second pass starts only after the first has gone through every record. It walks the
        ' whole list again, including records whose itempayment write failed, and writes one row
        ' per record into the items table.
        For Each itemPayment As ItemPayment In _itemPaymentList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                ' Here StatusEvent is raised before the cancel check, and Return again ends the
                ' method with the remaining records not written to items.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' DeleteListRecordFromDB is called with the items table, this ListID and False
                ' before the row is inserted. If it throws, the insert is not attempted and the
                ' Catch handles the record.
                DeleteListRecordFromDB("items", itemPayment.ListID, False)

                SSql = ""
                VSql = ""
                ' The items statement is built the same way as the itempayment insert: columns in
                ' SSql, placeholders in VSql, and parameters added in the same order.
                Sql = "INSERT INTO items" & " ( "

                commandAccess = New OleDbCommand()
                With commandAccess
                    .Parameters.Clear()
                    ' When ListID is empty, it is left out of the column list and the next field
                    ' appended supplies the first column once the comma is trimmed.
                    If itemPayment.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", itemPayment.ListID)
                        SSql = SSql & "ListID"
                        VSql = VSql & "@ListID"
                    End If

                    ' The record's Name is written to the FullName column of items, bound under
                    ' the parameter name @FullName.
                    If itemPayment.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", itemPayment.Name)
                        SSql = SSql & ",FullName"
                        VSql = VSql & ",@FullName"
                    End If

                    ' TableName is always added, with the value of TableNameDB, so the column list
                    ' is never empty. If ListID and Name are both empty, TableName becomes the
                    ' first column after trimming.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    SSql = SSql & ",TableName"
                    VSql = VSql & ",@TableName"

                    If itemPayment.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", itemPayment.BarCodeValue)
                        SSql = SSql & ",BarCodeValue"
                        VSql = VSql & ",@BarCodeValue"
                    End If

                    If itemPayment.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", itemPayment.ExternalGUID)
                        SSql = SSql & ",ExternalGUID"
                        VSql = VSql & ",@ExternalGUID"
                    End If

                    ' For example, ListID "L1", Name "Check" and no barcode or GUID give "INSERT
                    ' INTO items ( ListID,FullName,TableName ) VALUES (
                    ' @ListID,@FullName,@TableName )".
                    Sql = Sql & SSql.TrimStart(","c) & " ) VALUES ( " & VSql.TrimStart(","c) & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = Sql
                End With
                ' No counter is incremented for items rows, so gRowsAdded and gRowsUpdated reflect
                ' only the itempayment pass.
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Catch e As Exception
                ' Failures in this pass are logged with the ListID and statement text and passed
                ' to NewError. The command is then disposed and the loop moves on to the next
                ' record.
                glog.LogEntry(gError, "Error Populating MySQL server db. " & "ListID:" & itemPayment.ListID & ". " & Sql & " " & e.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", e.Message, "", Nothing)
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
            End Try
        Next

    End Sub

End Class
