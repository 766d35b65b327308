' Writes a list of time-tracking records into the timetracking table of an Access database over
' the shared OleDb connection, updating rows whose TxnID already exists and inserting the rest.
' For each record it first checks a global cancel flag and raises progress events. It then
' optionally counts rows with a matching TxnID to choose between a dynamically built UPDATE and a
' dynamically built INSERT. Both statements carry only the fields whose string values are
' non-empty, with dates, integers, decimals and booleans converted before being bound as
' parameters. Global counters track records sent, rows updated and rows added, and an exception on
' one record is logged and recorded before the loop moves to the next record.
Imports System.Data.OleDb
Imports Enumerations
Imports System.Data.SqlClient

Partial Public Class TimeTrackings

#Region "Public Methods and Properties"

#End Region

#Region "Populate Access DB"

    ''' <summary>
    ''' Returns nothing; its results are the database writes plus the global counters and events. It
    ''' relies on module-level state: oConnAccess must already be open, because nothing here opens
    ''' it, and gCancel, gRecordSent and gtotalRecord drive cancellation and progress.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _timeTrackingList As List(Of TimeTracking))
        Dim vSQLString As String = "" 'SQL statement to be executed
        Dim vSQLStringInsert As String = "" 'SQL statement to be executed
        Dim vSQLStringInsertValue As String = ""
        Dim vSQLStringUpdate As String = ""
        ' Declared outside the loop, so when the existence lookup is skipped it keeps its earlier
        ' value: 0 at the start, which sends the record to the INSERT branch, or the count left by
        ' a previous record's lookup.
        Dim vTimeTrackingId As Object = 0

        For Each timeTracking As TimeTracking In _timeTrackingList
            Try

                ' Cancellation is checked once per record, before any SQL runs. Exit Sub leaves
                ' the remaining records unwritten, while rows already written stay, since each
                ' statement executes on its own with no transaction in this method.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    ' The counter rises before the write is attempted, so records that later fail
                    ' are still counted as sent in the progress reported against gtotalRecord.
                    gRecordSent = gRecordSent + 1
                    ' Cleared per record so the Catch log shows only this record's SQL; a failure
                    ' during the lookup logs an empty statement.
                    vSQLStringUpdate = ""
                    RaiseEvent StatusEvent("Sending to database: TimeTracking")
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                End If

                ' The existence lookup runs only when gSupportUserDataField is set, gAppendData
                ' is empty or a refresh is writing.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    vSQLString = "SELECT COUNT(*) FROM timetracking WHERE TxnID = @TxnID"
                    commandAccess = New OleDbCommand(vSQLString, Module_SDKCore.oConnAccess)
                    ' If() turns a Nothing TxnID into an empty string, so a record without an id
                    ' is looked up as an empty id.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(timeTracking.TxnID, ""))
                    ' COUNT(*) comes back as a number held in an Object, and the following
                    ' comparison with 0 is resolved by late binding.
                    vTimeTrackingId = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If

                ' Any count of 1 or more chooses UPDATE. If two rows share a TxnID, the count is 2
                ' and the WHERE clause updates both; a count of 0 chooses INSERT.
                If vTimeTrackingId > 0 Then
                    vSQLStringUpdate = "UPDATE timetracking Set "

                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' A field is written only when its text is non-empty, and VB's string
                        ' comparison treats Nothing as "", so a missing field leaves the stored
                        ' column unchanged rather than clearing it. Only this first clause lacks a
                        ' leading comma.
                        If timeTracking.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture; unparseable text
                            ' throws and sends the record to the Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(timeTracking.TimeCreated))
                            vSQLStringUpdate = vSQLStringUpdate & "TimeCreated=@TimeCreated"
                        End If
                        If timeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(timeTracking.TimeModified))
                            vSQLStringUpdate = vSQLStringUpdate & ",TimeModified=@TimeModified"
                        End If
                        If timeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", timeTracking.EditSequence)
                            vSQLStringUpdate = vSQLStringUpdate & ",EditSequence=@EditSequence"
                        End If
                        If timeTracking.TxnNumber <> "" Then
                            ' Integer.Parse throws on non-integer text or on values beyond Int32,
                            ' for example "3000000000", and the record is skipped through the
                            ' Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(timeTracking.TxnNumber))
                            vSQLStringUpdate = vSQLStringUpdate & ",TxnNumber=@TxnNumber"
                        End If
                        If timeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(timeTracking.TxnDate))
                            vSQLStringUpdate = vSQLStringUpdate & ",TxnDate=@TxnDate"
                        End If
                        If timeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", timeTracking.EntityRef_ListID)
                            vSQLStringUpdate = vSQLStringUpdate & ",EntityRef_ListID=@EntityRef_ListID"
                        End If
                        If timeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", timeTracking.EntityRef_FullName)
                            vSQLStringUpdate = vSQLStringUpdate & ",EntityRef_FullName=@EntityRef_FullName"
                        End If
                        If timeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", timeTracking.CustomerRef_ListID)
                            vSQLStringUpdate = vSQLStringUpdate & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If timeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", timeTracking.CustomerRef_FullName)
                            vSQLStringUpdate = vSQLStringUpdate & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If timeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", timeTracking.ItemServiceRef_ListID)
                            vSQLStringUpdate = vSQLStringUpdate & ",ItemServiceRef_ListID=@ItemServiceRef_ListID"
                        End If
                        If timeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", timeTracking.ItemServiceRef_FullName)
                            vSQLStringUpdate = vSQLStringUpdate & ",ItemServiceRef_FullName=@ItemServiceRef_FullName"
                        End If
                        If timeTracking.Rate <> "" Then
                            ' InvariantCulture makes "12.50" read as twelve and a half whatever
                            ' the machine's decimal separator is.
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(timeTracking.Rate, Globalization.CultureInfo.InvariantCulture))
                            vSQLStringUpdate = vSQLStringUpdate & ",Rate=@Rate"
                        End If
                        If timeTracking.Duration <> "" Then
                            ' Duration is bound as the raw text, with no conversion.
                            .Parameters.AddWithValue("@Duration", timeTracking.Duration)
                            vSQLStringUpdate = vSQLStringUpdate & ",Duration=@Duration"
                        End If
                        If timeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", timeTracking.ClassRef_ListID)
                            vSQLStringUpdate = vSQLStringUpdate & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If timeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", timeTracking.ClassRef_FullName)
                            vSQLStringUpdate = vSQLStringUpdate & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If timeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", timeTracking.PayrollItemWageRef_ListID)
                            vSQLStringUpdate = vSQLStringUpdate & ",PayrollItemWageRef_ListID=@PayrollItemWageRef_ListID"
                        End If
                        If timeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", timeTracking.PayrollItemWageRef_FullName)
                            vSQLStringUpdate = vSQLStringUpdate & ",PayrollItemWageRef_FullName=@PayrollItemWageRef_FullName"
                        End If
                        If timeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", timeTracking.Notes)
                            vSQLStringUpdate = vSQLStringUpdate & ",Notes=@Notes"
                        End If
                        If timeTracking.IsBillable <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case;
                            ' other text such as "1" throws a FormatException.
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(timeTracking.IsBillable))
                            vSQLStringUpdate = vSQLStringUpdate & ",IsBillable=@IsBillable"
                        End If
                        If timeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(timeTracking.IsBilled))
                            vSQLStringUpdate = vSQLStringUpdate & ",IsBilled=@IsBilled"
                        End If
                        If timeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", timeTracking.BillableStatus)
                            vSQLStringUpdate = vSQLStringUpdate & ",BillableStatus=@BillableStatus"
                        End If
                        If timeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", timeTracking.ExternalGUID)
                            vSQLStringUpdate = vSQLStringUpdate & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is written as an empty string on every update, which also
                        ' guarantees the SET list has at least one assignment.
                        .Parameters.AddWithValue("@LSData", "")
                        vSQLStringUpdate = vSQLStringUpdate & ",LSData=@LSData"
                        ' Removes the stray comma left when TimeCreated was empty. For example,
                        ' "UPDATE timetracking Set ,TimeModified=@TimeModified,LSData=@LSData"
                        ' becomes "UPDATE timetracking Set
                        ' TimeModified=@TimeModified,LSData=@LSData".
                        vSQLStringUpdate = vSQLStringUpdate.Replace("UPDATE timetracking Set ,", "UPDATE timetracking Set ")
                        ' Added after the comma repair; it can always lead with a comma because
                        ' the LSData assignment precedes it.
                        If timeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", timeTracking.UserData)
                            vSQLStringUpdate = vSQLStringUpdate & ",UserData=@UserData"
                        End If
                        ' OleDb binds parameters by position, not by name, so TxnID is added last
                        ' to line up with the WHERE placeholder at the end of the text. Reordering
                        ' any AddWithValue call relative to its clause would bind values to the
                        ' wrong columns.
                        .Parameters.AddWithValue("@TxnID", If(timeTracking.TxnID, ""))
                        vSQLStringUpdate = vSQLStringUpdate & " WHERE TxnID=@TxnID"

                        .Connection = Module_SDKCore.oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = vSQLStringUpdate
                    End With

                    ' Executes against the shared Access connection.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' Reached only after ExecuteNonQuery returns, so failed statements are not
                    ' counted. It counts statements run, not rows affected.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    vSQLStringInsert = ""
                    vSQLStringInsertValue = ""
                    ' vSQLStringUpdate is reused to hold the INSERT text, so the Catch log shows
                    ' this statement as well.
                    vSQLStringUpdate = "INSERT INTO timetracking ( "

                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()


                        ' TxnID goes first without a comma. When it is empty, the column is left
                        ' out of the insert and every entry that follows starts with a comma,
                        ' which is trimmed when the statement is assembled.
                        If timeTracking.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", timeTracking.TxnID)
                            vSQLStringInsert = vSQLStringInsert & "TxnID"
                            vSQLStringInsertValue = vSQLStringInsertValue & "@TxnID"
                        End If

                        ' Each column name and its placeholder are appended in the same order the
                        ' parameter is added, as positional OleDb binding requires.
                        If timeTracking.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(timeTracking.TimeCreated))
                            vSQLStringInsert = vSQLStringInsert & ",TimeCreated"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@TimeCreated"
                        End If
                        If timeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(timeTracking.TimeModified))
                            vSQLStringInsert = vSQLStringInsert & ",TimeModified"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@TimeModified"
                        End If
                        If timeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", timeTracking.EditSequence)
                            vSQLStringInsert = vSQLStringInsert & ",EditSequence"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@EditSequence"
                        End If
                        If timeTracking.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(timeTracking.TxnNumber))
                            vSQLStringInsert = vSQLStringInsert & ",TxnNumber"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@TxnNumber"
                        End If
                        If timeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(timeTracking.TxnDate))
                            vSQLStringInsert = vSQLStringInsert & ",TxnDate"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@TxnDate"
                        End If
                        If timeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", timeTracking.EntityRef_ListID)
                            vSQLStringInsert = vSQLStringInsert & ",EntityRef_ListID"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@EntityRef_ListID"
                        End If
                        If timeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", timeTracking.EntityRef_FullName)
                            vSQLStringInsert = vSQLStringInsert & ",EntityRef_FullName"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@EntityRef_FullName"
                        End If
                        If timeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", timeTracking.CustomerRef_ListID)
                            vSQLStringInsert = vSQLStringInsert & ",CustomerRef_ListID"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@CustomerRef_ListID"
                        End If
                        If timeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", timeTracking.CustomerRef_FullName)
                            vSQLStringInsert = vSQLStringInsert & ",CustomerRef_FullName"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@CustomerRef_FullName"
                        End If
                        If timeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", timeTracking.ItemServiceRef_ListID)
                            vSQLStringInsert = vSQLStringInsert & ",ItemServiceRef_ListID"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@ItemServiceRef_ListID"
                        End If
                        If timeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", timeTracking.ItemServiceRef_FullName)
                            vSQLStringInsert = vSQLStringInsert & ",ItemServiceRef_FullName"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@ItemServiceRef_FullName"
                        End If
                        If timeTracking.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(timeTracking.Rate, Globalization.CultureInfo.InvariantCulture))
                            vSQLStringInsert = vSQLStringInsert & ",Rate"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@Rate"
                        End If
                        If timeTracking.Duration <> "" Then
                            .Parameters.AddWithValue("@Duration", timeTracking.Duration)
                            vSQLStringInsert = vSQLStringInsert & ",Duration"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@Duration"
                        End If
                        If timeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", timeTracking.ClassRef_ListID)
                            vSQLStringInsert = vSQLStringInsert & ",ClassRef_ListID"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@ClassRef_ListID"
                        End If
                        If timeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", timeTracking.ClassRef_FullName)
                            vSQLStringInsert = vSQLStringInsert & ",ClassRef_FullName"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@ClassRef_FullName"
                        End If
                        If timeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", timeTracking.PayrollItemWageRef_ListID)
                            vSQLStringInsert = vSQLStringInsert & ",PayrollItemWageRef_ListID"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@PayrollItemWageRef_ListID"
                        End If
                        If timeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", timeTracking.PayrollItemWageRef_FullName)
                            vSQLStringInsert = vSQLStringInsert & ",PayrollItemWageRef_FullName"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@PayrollItemWageRef_FullName"
                        End If
                        If timeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", timeTracking.Notes)
                            vSQLStringInsert = vSQLStringInsert & ",Notes"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@Notes"
                        End If
                        If timeTracking.IsBillable <> "" Then
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(timeTracking.IsBillable))
                            vSQLStringInsert = vSQLStringInsert & ",IsBillable"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@IsBillable"
                        End If
                        If timeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(timeTracking.IsBilled))
                            vSQLStringInsert = vSQLStringInsert & ",IsBilled"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@IsBilled"
                        End If
                        If timeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", timeTracking.BillableStatus)
                            vSQLStringInsert = vSQLStringInsert & ",BillableStatus"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@BillableStatus"
                        End If
                        If timeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", timeTracking.ExternalGUID)
                            vSQLStringInsert = vSQLStringInsert & ",ExternalGUID"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@ExternalGUID"
                        End If
                        ' Unlike the UPDATE, the INSERT never writes LSData, so a new row gets
                        ' whatever the table gives that column.
                        If timeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", timeTracking.UserData)
                            vSQLStringInsert = vSQLStringInsert & ",UserData"
                            vSQLStringInsertValue = vSQLStringInsertValue & ",@UserData"
                        End If

                        ' TrimStart removes the leading comma of both lists. For example, with
                        ' TxnID empty and only TimeCreated and Rate set, ",TimeCreated,Rate"
                        ' yields "INSERT INTO timetracking ( TimeCreated,Rate ) VALUES (
                        ' @TimeCreated,@Rate )". If every field is empty, both lists come out
                        ' empty.
                        vSQLStringUpdate = vSQLStringUpdate & vSQLStringInsert.TrimStart(","c) & " ) VALUES ( " & vSQLStringInsertValue.TrimStart(","c) & " )"

                        .Connection = Module_SDKCore.oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = vSQLStringUpdate
                    End With

                    ' Executes the insert against the shared Access connection.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' Like the update counter, this is incremented only after the insert statement
                    ' succeeds.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch exc As Exception
                ' commandAccess is a field, not a local, so this disposes whichever command it
                ' holds when the failure happened: the lookup command or the write command.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log line carries the TxnID, the SQL text built so far for this record and
                ' the exception message, but no parameter values.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & timeTracking.TxnID & ". " & vSQLStringUpdate & " " & exc.Message, gMyName, False)
                ' The failure is also recorded through NewError under TableNameQB, with the step
                ' named "Populating Access".
                NewError(TableNameQB, "Populating Access", exc.Message, "", Nothing)
                ' One bad record does not stop the batch; the loop goes on with the next record.
                Continue For
            End Try
        Next
    End Sub

#End Region

End Class
