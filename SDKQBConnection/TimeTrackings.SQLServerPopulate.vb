' Copies a list of time-tracking records into the SQL Server table timetracking, updating the row
' that has the same TxnID or inserting a new one. For each record it checks the shared cancel
' flag, advances the progress counters and raises status events. It may then count rows with that
' TxnID to choose between UPDATE and INSERT. Either statement is built only from the record's
' non-empty fields, each bound as a parameter, and runs on the shared connection oConnSQL through
' the shared commandSQL. A failing record is logged and reported through NewError, and the loop
' goes on to the next one.
Imports System.Data.SqlClient

Partial Public Class TimeTrackings


#Region "SQL Server"
    ''' <summary>
    ''' Runs one UPDATE or INSERT per list entry and updates gRecordSent, gRowsUpdated and
    ''' gRowsAdded as it goes. It opens no transaction, so rows written before a cancel or an error
    ''' stay in the table.
    ''' </summary>
    Private Sub SQLServerPopulate(_timeTrackingList As List(Of TimeTracking))
        Dim mySQL As String = ""
        Dim mySQLUp As String = ""
        Dim mySQLFields As String = ""
        Dim mySQLValues As String = ""
        ' Holds the row count that decides UPDATE versus INSERT. It is declared once, outside the
        ' loop, so when the existence check is skipped it keeps the previous record's result, or 0
        ' before any check, which leads to an INSERT.
        Dim myExist As Object = 0
        ' Each record has its own Try block, so an exception on one record is caught below and the
        ' next record is still processed.
        For Each cTimeTracking In _timeTrackingList
            Try
                ' Cancellation is checked only between records. A statement that has already
                ' started finishes, and the method returns without touching the remaining records.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The counter goes up before the write is tried, so failed records still count
                ' toward the progress shown by RecordEvent.
                gRecordSent += 1
                mySQLUp = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'check if doesnot exist & update
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then

                    ' The existence check runs only when user data fields are supported,
                    ' gAppendData is empty, or a refresh is in progress. Otherwise the choice
                    ' below rests on the earlier value of myExist.
                    mySQL = "SELECT COUNT(*) FROM timetracking WHERE TxnID = @TxnID"
                    commandSQL = New SqlCommand(mySQL, oConnSQL)
                    ' If() turns a Nothing TxnID into an empty string, because AddWithValue with
                    ' Nothing would leave the parameter without a value.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(cTimeTracking.TxnID, ""))
                    ' ExecuteScalar returns the COUNT(*) result as a boxed integer. The command is
                    ' disposed right after, and commandSQL is reused for the write.
                    myExist = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If
                ' myExist is an Object, so this comparison is late-bound. Any count of 1 or more,
                ' for example 2 for duplicate TxnIDs, leads to one UPDATE that changes every
                ' matching row.
                If myExist > 0 Then
                    'update
                    mySQLUp = "UPDATE timetracking Set "
                    ' The command text is set only after all parameters are added, because the SET
                    ' list grows along with the parameters.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' In VB a Nothing string compares equal to "", so this test and every one
                        ' below it skip both missing and empty fields. A skipped field leaves its
                        ' column unchanged on UPDATE.
                        If cTimeTracking.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' parse throws a FormatException, which the Catch below handles, and
                            ' the record is not written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(cTimeTracking.TimeCreated))
                            mySQLUp += "TimeCreated=@TimeCreated"
                        End If
                        If cTimeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(cTimeTracking.TimeModified))
                            mySQLUp += ",TimeModified=@TimeModified"
                        End If
                        If cTimeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", cTimeTracking.EditSequence)
                            mySQLUp += ",EditSequence=@EditSequence"
                        End If
                        If cTimeTracking.TxnNumber <> "" Then
                            ' Int32.Parse throws on anything that is not a whole number. For
                            ' example, "12" binds as 12, while "12.0" sends this record to the
                            ' Catch.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(cTimeTracking.TxnNumber))
                            mySQLUp += ",TxnNumber=@TxnNumber"
                        End If
                        If cTimeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(cTimeTracking.TxnDate))
                            mySQLUp += ",TxnDate=@TxnDate"
                        End If
                        If cTimeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", cTimeTracking.EntityRef_ListID)
                            mySQLUp += ",EntityRef_ListID=@EntityRef_ListID"
                        End If
                        If cTimeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", cTimeTracking.EntityRef_FullName)
                            mySQLUp += ",EntityRef_FullName=@EntityRef_FullName"
                        End If
                        If cTimeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", cTimeTracking.CustomerRef_ListID)
                            mySQLUp += ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If cTimeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", cTimeTracking.CustomerRef_FullName)
                            mySQLUp += ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If cTimeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", cTimeTracking.ItemServiceRef_ListID)
                            mySQLUp += ",ItemServiceRef_ListID=@ItemServiceRef_ListID"
                        End If
                        If cTimeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", cTimeTracking.ItemServiceRef_FullName)
                            mySQLUp += ",ItemServiceRef_FullName=@ItemServiceRef_FullName"
                        End If
                        If cTimeTracking.Rate <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so a period is the
                            ' decimal separator in Rate on any machine.
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(cTimeTracking.Rate, Globalization.CultureInfo.InvariantCulture))
                            mySQLUp += ",Rate=@Rate"
                        End If
                        ' Duration is bound as the raw string, with no conversion, so SQL Server
                        ' converts it to the column's type when the statement runs.
                        If cTimeTracking.Duration <> "" Then
                            .Parameters.AddWithValue("@Duration", cTimeTracking.Duration)
                            mySQLUp += ",Duration=@Duration"
                        End If
                        If cTimeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", cTimeTracking.ClassRef_ListID)
                            mySQLUp += ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If cTimeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", cTimeTracking.ClassRef_FullName)
                            mySQLUp += ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If cTimeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", cTimeTracking.PayrollItemWageRef_ListID)
                            mySQLUp += ",PayrollItemWageRef_ListID=@PayrollItemWageRef_ListID"
                        End If
                        If cTimeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", cTimeTracking.PayrollItemWageRef_FullName)
                            mySQLUp += ",PayrollItemWageRef_FullName=@PayrollItemWageRef_FullName"
                        End If
                        If cTimeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", cTimeTracking.Notes)
                            mySQLUp += ",Notes=@Notes"
                        End If
                        ' Convert.ToBoolean accepts "true" or "false" in any letter case. Other
                        ' text, such as "1", throws and is handled by the Catch.
                        If cTimeTracking.IsBillable <> "" Then
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(cTimeTracking.IsBillable))
                            mySQLUp += ",IsBillable=@IsBillable"
                        End If
                        If cTimeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(cTimeTracking.IsBilled))
                            mySQLUp += ",IsBilled=@IsBilled"
                        End If
                        If cTimeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", cTimeTracking.BillableStatus)
                            mySQLUp += ",BillableStatus=@BillableStatus"
                        End If
                        If cTimeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", cTimeTracking.ExternalGUID)
                            mySQLUp += ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is always reset to an empty string on UPDATE. Because of this,
                        ' the SET list is never empty, even when every optional field is blank.
                        .Parameters.AddWithValue("@LSData", "")
                        mySQLUp += ",LSData=@LSData"
                        ' When TimeCreated is empty, the list starts with a comma. For example, if
                        ' only LSData is set, "UPDATE timetracking Set ,LSData=@LSData" becomes
                        ' "UPDATE timetracking Set LSData=@LSData". This runs before UserData is
                        ' appended, but LSData already guarantees a leading assignment.
                        mySQLUp = mySQLUp.Replace("UPDATE timetracking Set ,", "UPDATE timetracking Set ")
                        ' UserData is written only when it is non-empty, so an empty value keeps
                        ' whatever the row already holds.
                        If cTimeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", cTimeTracking.UserData)
                            mySQLUp += ",UserData=@UserData"
                        End If

                        ' TxnID is bound last, only for the WHERE clause, and is never in the SET
                        ' list, so the key itself is not changed.
                        .Parameters.AddWithValue("@TxnID", If(cTimeTracking.TxnID, ""))
                        mySQLUp += " WHERE TxnID=@TxnID"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = mySQLUp
                    End With
                    ' The update counter goes up only after ExecuteNonQuery returns. It counts
                    ' statements, not affected rows.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    'Insert
                    mySQLFields = ""
                    mySQLValues = ""
                    ' The column names and the @-placeholders are collected in two parallel
                    ' strings in the same order, so each value lines up with its column.
                    mySQLUp = "INSERT INTO timetracking ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' TxnID is the only field with no leading comma. When it is empty, the
                        ' next field starts the lists with a comma, which TrimStart removes below.
                        If cTimeTracking.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", cTimeTracking.TxnID)
                            mySQLFields += "TxnID"
                            mySQLValues += "@TxnID"
                        End If
                        ' Parsing here follows the same culture and exception rules as the UPDATE
                        ' branch, so a bad date also skips the INSERT.
                        If cTimeTracking.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(cTimeTracking.TimeCreated))
                            mySQLFields += ",TimeCreated"
                            mySQLValues += ",@TimeCreated"
                        End If
                        If cTimeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(cTimeTracking.TimeModified))
                            mySQLFields += ",TimeModified"
                            mySQLValues += ",@TimeModified"
                        End If
                        If cTimeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", cTimeTracking.EditSequence)
                            mySQLFields += ",EditSequence"
                            mySQLValues += ",@EditSequence"
                        End If
                        If cTimeTracking.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(cTimeTracking.TxnNumber))
                            mySQLFields += ",TxnNumber"
                            mySQLValues += ",@TxnNumber"
                        End If
                        If cTimeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(cTimeTracking.TxnDate))
                            mySQLFields += ",TxnDate"
                            mySQLValues += ",@TxnDate"
                        End If
                        If cTimeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", cTimeTracking.EntityRef_ListID)
                            mySQLFields += ",EntityRef_ListID"
                            mySQLValues += ",@EntityRef_ListID"
                        End If
                        If cTimeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", cTimeTracking.EntityRef_FullName)
                            mySQLFields += ",EntityRef_FullName"
                            mySQLValues += ",@EntityRef_FullName"
                        End If
                        If cTimeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", cTimeTracking.CustomerRef_ListID)
                            mySQLFields += ",CustomerRef_ListID"
                            mySQLValues += ",@CustomerRef_ListID"
                        End If
                        If cTimeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", cTimeTracking.CustomerRef_FullName)
                            mySQLFields += ",CustomerRef_FullName"
                            mySQLValues += ",@CustomerRef_FullName"
                        End If
                        If cTimeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", cTimeTracking.ItemServiceRef_ListID)
                            mySQLFields += ",ItemServiceRef_ListID"
                            mySQLValues += ",@ItemServiceRef_ListID"
                        End If
                        If cTimeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", cTimeTracking.ItemServiceRef_FullName)
                            mySQLFields += ",ItemServiceRef_FullName"
                            mySQLValues += ",@ItemServiceRef_FullName"
                        End If
                        If cTimeTracking.Rate <> "" Then
                            ' Rate is parsed with the invariant culture here too, so inserted and
                            ' updated rates are read the same way.
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(cTimeTracking.Rate, Globalization.CultureInfo.InvariantCulture))
                            mySQLFields += ",Rate"
                            mySQLValues += ",@Rate"
                        End If
                        If cTimeTracking.Duration <> "" Then
                            .Parameters.AddWithValue("@Duration", cTimeTracking.Duration)
                            mySQLFields += ",Duration"
                            mySQLValues += ",@Duration"
                        End If
                        If cTimeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", cTimeTracking.ClassRef_ListID)
                            mySQLFields += ",ClassRef_ListID"
                            mySQLValues += ",@ClassRef_ListID"
                        End If
                        If cTimeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", cTimeTracking.ClassRef_FullName)
                            mySQLFields += ",ClassRef_FullName"
                            mySQLValues += ",@ClassRef_FullName"
                        End If
                        If cTimeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", cTimeTracking.PayrollItemWageRef_ListID)
                            mySQLFields += ",PayrollItemWageRef_ListID"
                            mySQLValues += ",@PayrollItemWageRef_ListID"
                        End If
                        If cTimeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", cTimeTracking.PayrollItemWageRef_FullName)
                            mySQLFields += ",PayrollItemWageRef_FullName"
                            mySQLValues += ",@PayrollItemWageRef_FullName"
                        End If
                        If cTimeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", cTimeTracking.Notes)
                            mySQLFields += ",Notes"
                            mySQLValues += ",@Notes"
                        End If
                        If cTimeTracking.IsBillable <> "" Then
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(cTimeTracking.IsBillable))
                            mySQLFields += ",IsBillable"
                            mySQLValues += ",@IsBillable"
                        End If
                        If cTimeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(cTimeTracking.IsBilled))
                            mySQLFields += ",IsBilled"
                            mySQLValues += ",@IsBilled"
                        End If
                        If cTimeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", cTimeTracking.BillableStatus)
                            mySQLFields += ",BillableStatus"
                            mySQLValues += ",@BillableStatus"
                        End If
                        If cTimeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", cTimeTracking.ExternalGUID)
                            mySQLFields += ",ExternalGUID"
                            mySQLValues += ",@ExternalGUID"
                        End If
                        ' The INSERT never sets LSData, so new rows get the column's database
                        ' default rather than the empty string that UPDATE writes.
                        If cTimeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", cTimeTracking.UserData)
                            mySQLFields += ",UserData"
                            mySQLValues += ",@UserData"
                        End If
                        ' TrimStart drops any leading commas from both lists. For example, fields
                        ' ",TimeCreated,Notes" and values ",@TimeCreated,@Notes" give "INSERT INTO
                        ' timetracking ( TimeCreated,Notes ) VALUES ( @TimeCreated,@Notes )".
                        mySQLUp = mySQLUp & mySQLFields.TrimStart(","c) & " ) VALUES ( " & mySQLValues.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = mySQLUp
                    End With
                    ' gRowsAdded goes up only after the INSERT runs without an exception.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandSQL is a shared field, so this disposes whichever command was active when
                ' the exception was thrown, whether that was the count query or the write.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The log entry includes the TxnID and the statement text built so far (mySQLUp).
                ' This shows which fields were included before the failure, or the INSERT/UPDATE
                ' prefix if the failure came earlier.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & cTimeTracking.TxnID & ". " & mySQLUp & " " & ex.Message, gMyName, False)
                ' The error is recorded against this table, and the loop then continues with the
                ' next record instead of stopping the whole run.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try

        Next

    End Sub
#End Region


End Class
