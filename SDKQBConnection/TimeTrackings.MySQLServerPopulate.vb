' Copies a list of time tracking records into the MySQL table timetracking, one record at a time,
' over the shared connection oConnMySQL. For each record it checks the cancel flag, raises
' progress events and may count existing rows with the same TxnID. Then it either updates those
' rows or inserts a new one, building the SQL from only the fields that are non-empty. The
' class-level command commandMySQL is created, run and disposed for each statement. A failure on
' one record is logged and reported, and the loop moves on to the next record.
Imports MySql.Data.MySqlClient

Partial Public Class TimeTrackings


#Region "MySQL"

    ''' <summary>
    ''' Each record is handled on its own: nothing is batched or wrapped in a transaction. Rows
    ''' written before a failure or a cancel stay written. The counters gRecordSent, gRowsUpdated
    ''' and gRowsAdded keep growing across calls, because this method only adds to them.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _timeTrackingList As List(Of TimeTracking))
        Dim commandText = ""
        Dim commandText2 = ""
        Dim commandText5 = ""
        Dim commandText6 = ""
        ' Holds the result of the COUNT query and is declared outside the loop, so it carries over
        ' between records. Its starting value of 0 means the insert branch is taken whenever the
        ' check has not yet run. For example, with gSupportUserDataField False, gAppendData
        ' non-empty and no refresh, every record is inserted.
        Dim existingKey As Object = 0

        For Each _timeTracking In _timeTrackingList
            Try
                ' Cancellation is checked before any work on the current record, and Return leaves
                ' the whole method rather than just skipping this record.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' The counter goes up before the record is written, so it counts attempts,
                ' including records that later fail in the Catch.
                gRecordSent = gRecordSent + 1
                commandText2 = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                ' Reports progress as sent versus total. For example, on the third record of ten
                ' with gRecordSent starting at 0, the values are 3 and 10.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when user data is supported, nothing is being
                ' appended or a refresh is writing. Otherwise no SELECT is issued and the branch below relies on the count
                ' left from earlier.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then 'support UserData
                    commandText = "SELECT COUNT(*) FROM timetracking WHERE TxnID = @TxnID"
                    commandMySQL = New MySqlCommand(commandText, oConnMySQL)
                    ' TxnID is passed as a parameter rather than spliced into the text, so quotes
                    ' inside it cannot break the statement.
                    commandMySQL.Parameters.AddWithValue("@TxnID", _timeTracking.TxnID)
                    ' ExecuteScalar returns the count as a boxed number in an Object. The
                    ' comparison below relies on late binding to read it.
                    existingKey = commandMySQL.ExecuteScalar()
                    ' commandMySQL is a class-level field rather than a local. It is disposed
                    ' after each statement and replaced by a new command for the next one.
                    commandMySQL.Dispose()
                End If

                ' A count of 1 or more chooses the update. Because the UPDATE filters only on
                ' TxnID, it changes every row that shares that TxnID.
                If existingKey > 0 Then 'update
                    'MySQL does not allow single quote if column type is int
                    commandText2 = "UPDATE timetracking Set "
                    ' The new command has no connection or text yet. Both are assigned only after
                    ' all parameters and SQL fragments have been collected.
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        ' Each field is added only when its text is non-empty. An empty value
                        ' therefore leaves the stored column unchanged instead of clearing it.
                        If _timeTracking.TimeCreated <> "" Then
                            ' Convert.ToDateTime, Integer.Parse, Convert.ToDecimal and
                            ' Convert.ToBoolean throw on text they cannot read; dates are read with
                            ' the current culture, decimals with the invariant one. Such a record drops into
                            ' the Catch below and nothing is written for it. Integer.Parse also
                            ' throws above 2147483647. Convert.ToBoolean accepts only "True" or
                            ' "False" in any letter case, not "1" or "0".
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_timeTracking.TimeCreated))
                            ' This is the only fragment without a leading comma. Every later one
                            ' begins with a comma, which is removed once the list is built when
                            ' this one is absent.
                            commandText2 = commandText2 & "TimeCreated=@TimeCreated"
                        End If
                        If _timeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_timeTracking.TimeModified))
                            commandText2 = commandText2 & ",TimeModified=@TimeModified"
                        End If
                        If _timeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _timeTracking.EditSequence)
                            commandText2 = commandText2 & ",EditSequence=@EditSequence"
                        End If
                        If _timeTracking.TxnNumber <> "" Then
                            ' TxnNumber is sent as an Integer, which fits the comment above about
                            ' int columns not taking quoted values.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_timeTracking.TxnNumber))
                            commandText2 = commandText2 & ",TxnNumber=@TxnNumber"
                        End If
                        If _timeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_timeTracking.TxnDate))
                            commandText2 = commandText2 & ",TxnDate=@TxnDate"
                        End If
                        If _timeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", _timeTracking.EntityRef_ListID)
                            commandText2 = commandText2 & ",EntityRef_ListID=@EntityRef_ListID"
                        End If
                        If _timeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", _timeTracking.EntityRef_FullName)
                            commandText2 = commandText2 & ",EntityRef_FullName=@EntityRef_FullName"
                        End If
                        If _timeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _timeTracking.CustomerRef_ListID)
                            commandText2 = commandText2 & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If _timeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _timeTracking.CustomerRef_FullName)
                            commandText2 = commandText2 & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If _timeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", _timeTracking.ItemServiceRef_ListID)
                            commandText2 = commandText2 & ",ItemServiceRef_ListID=@ItemServiceRef_ListID"
                        End If
                        If _timeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", _timeTracking.ItemServiceRef_FullName)
                            commandText2 = commandText2 & ",ItemServiceRef_FullName=@ItemServiceRef_FullName"
                        End If
                        If _timeTracking.Rate <> "" Then
                            ' Parsing with the invariant culture always reads a dot as the decimal
                            ' separator. For example, "12.50" becomes 12.5 whatever the machine's
                            ' regional settings.
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_timeTracking.Rate, Globalization.CultureInfo.InvariantCulture))
                            commandText2 = commandText2 & ",Rate=@Rate"
                        End If
                        If _timeTracking.Duration <> "" Then
                            ' Duration is passed through as text, exactly as received, with no
                            ' conversion.
                            .Parameters.AddWithValue("@Duration", _timeTracking.Duration)
                            commandText2 = commandText2 & ",Duration=@Duration"
                        End If
                        If _timeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _timeTracking.ClassRef_ListID)
                            commandText2 = commandText2 & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If _timeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _timeTracking.ClassRef_FullName)
                            commandText2 = commandText2 & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If _timeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", _timeTracking.PayrollItemWageRef_ListID)
                            commandText2 = commandText2 & ",PayrollItemWageRef_ListID=@PayrollItemWageRef_ListID"
                        End If
                        If _timeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", _timeTracking.PayrollItemWageRef_FullName)
                            commandText2 = commandText2 & ",PayrollItemWageRef_FullName=@PayrollItemWageRef_FullName"
                        End If
                        If _timeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _timeTracking.Notes)
                            commandText2 = commandText2 & ",Notes=@Notes"
                        End If
                        If _timeTracking.IsBillable <> "" Then
                            ' IsBillable and IsBilled are sent as Boolean values rather than as
                            ' their text.
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(_timeTracking.IsBillable))
                            commandText2 = commandText2 & ",IsBillable=@IsBillable"
                        End If
                        If _timeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(_timeTracking.IsBilled))
                            commandText2 = commandText2 & ",IsBilled=@IsBilled"
                        End If
                        If _timeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", _timeTracking.BillableStatus)
                            commandText2 = commandText2 & ",BillableStatus=@BillableStatus"
                        End If
                        If _timeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _timeTracking.ExternalGUID)
                            commandText2 = commandText2 & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is always written, as an empty string. This guarantees the SET
                        ' list holds at least one assignment even when every optional field is
                        ' empty.
                        .Parameters.AddWithValue("@LSData", "")
                        commandText2 = commandText2 & ",LSData=@LSData"
                        ' The leading comma is removed only after LSData has been appended, so
                        ' something always follows Set. For example, with TimeCreated empty and
                        ' TimeModified present, "UPDATE timetracking Set
                        ' ,TimeModified=@TimeModified,LSData=@LSData" becomes "UPDATE timetracking
                        ' Set TimeModified=@TimeModified,LSData=@LSData".
                        commandText2 = commandText2.Replace("UPDATE timetracking Set ,", "UPDATE timetracking Set ")
                        ' UserData is appended after the comma cleanup. Its leading comma is
                        ' correct because LSData always comes before it.
                        If _timeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _timeTracking.UserData)
                            commandText2 = commandText2 & ",UserData=@UserData"
                        End If
                        ' A Nothing TxnID is sent as an empty string, so the statement still has a
                        ' value for the WHERE parameter.
                        .Parameters.AddWithValue("@TxnID", If(_timeTracking.TxnID, ""))
                        commandText2 = commandText2 & " WHERE TxnID=@TxnID"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = commandText2
                    End With
                    ' The return value of ExecuteNonQuery is ignored. gRowsUpdated therefore
                    ' counts UPDATE statements run, not rows the server reports as changed.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsUpdated += 1
                Else 'insert
                    ' The column list and value list are cleared for each record, so fragments
                    ' from an earlier record cannot leak into this INSERT.
                    commandText5 = ""
                    commandText6 = ""
                    commandText2 = "INSERT INTO timetracking ( "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        ' TxnID is the only fragment without a leading comma. Every later branch
                        ' appends to the column list and the value list together, so the two stay
                        ' paired in the same order.
                        If _timeTracking.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _timeTracking.TxnID)
                            commandText5 = commandText5 & "TxnID"
                            commandText6 = commandText6 & "@TxnID"
                        End If
                        If _timeTracking.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_timeTracking.TimeCreated))
                            commandText5 = commandText5 & ",TimeCreated"
                            commandText6 = commandText6 & ",@TimeCreated"
                        End If
                        If _timeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_timeTracking.TimeModified))
                            commandText5 = commandText5 & ",TimeModified"
                            commandText6 = commandText6 & ",@TimeModified"
                        End If
                        If _timeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _timeTracking.EditSequence)
                            commandText5 = commandText5 & ",EditSequence"
                            commandText6 = commandText6 & ",@EditSequence"
                        End If
                        If _timeTracking.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_timeTracking.TxnNumber))
                            commandText5 = commandText5 & ",TxnNumber"
                            commandText6 = commandText6 & ",@TxnNumber"
                        End If
                        If _timeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_timeTracking.TxnDate))
                            commandText5 = commandText5 & ",TxnDate"
                            commandText6 = commandText6 & ",@TxnDate"
                        End If
                        If _timeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", _timeTracking.EntityRef_ListID)
                            commandText5 = commandText5 & ",EntityRef_ListID"
                            commandText6 = commandText6 & ",@EntityRef_ListID"
                        End If
                        If _timeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", _timeTracking.EntityRef_FullName)
                            commandText5 = commandText5 & ",EntityRef_FullName"
                            commandText6 = commandText6 & ",@EntityRef_FullName"
                        End If
                        If _timeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _timeTracking.CustomerRef_ListID)
                            commandText5 = commandText5 & ",CustomerRef_ListID"
                            commandText6 = commandText6 & ",@CustomerRef_ListID"
                        End If
                        If _timeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _timeTracking.CustomerRef_FullName)
                            commandText5 = commandText5 & ",CustomerRef_FullName"
                            commandText6 = commandText6 & ",@CustomerRef_FullName"
                        End If
                        If _timeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", _timeTracking.ItemServiceRef_ListID)
                            commandText5 = commandText5 & ",ItemServiceRef_ListID"
                            commandText6 = commandText6 & ",@ItemServiceRef_ListID"
                        End If
                        If _timeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", _timeTracking.ItemServiceRef_FullName)
                            commandText5 = commandText5 & ",ItemServiceRef_FullName"
                            commandText6 = commandText6 & ",@ItemServiceRef_FullName"
                        End If
                        If _timeTracking.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_timeTracking.Rate, Globalization.CultureInfo.InvariantCulture))
                            commandText5 = commandText5 & ",Rate"
                            commandText6 = commandText6 & ",@Rate"
                        End If
                        If _timeTracking.Duration <> "" Then
                            .Parameters.AddWithValue("@Duration", _timeTracking.Duration)
                            commandText5 = commandText5 & ",Duration"
                            commandText6 = commandText6 & ",@Duration"
                        End If
                        If _timeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _timeTracking.ClassRef_ListID)
                            commandText5 = commandText5 & ",ClassRef_ListID"
                            commandText6 = commandText6 & ",@ClassRef_ListID"
                        End If
                        If _timeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _timeTracking.ClassRef_FullName)
                            commandText5 = commandText5 & ",ClassRef_FullName"
                            commandText6 = commandText6 & ",@ClassRef_FullName"
                        End If
                        If _timeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", _timeTracking.PayrollItemWageRef_ListID)
                            commandText5 = commandText5 & ",PayrollItemWageRef_ListID"
                            commandText6 = commandText6 & ",@PayrollItemWageRef_ListID"
                        End If
                        If _timeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", _timeTracking.PayrollItemWageRef_FullName)
                            commandText5 = commandText5 & ",PayrollItemWageRef_FullName"
                            commandText6 = commandText6 & ",@PayrollItemWageRef_FullName"
                        End If
                        If _timeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _timeTracking.Notes)
                            commandText5 = commandText5 & ",Notes"
                            commandText6 = commandText6 & ",@Notes"
                        End If
                        If _timeTracking.IsBillable <> "" Then
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(_timeTracking.IsBillable))
                            commandText5 = commandText5 & ",IsBillable"
                            commandText6 = commandText6 & ",@IsBillable"
                        End If
                        If _timeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(_timeTracking.IsBilled))
                            commandText5 = commandText5 & ",IsBilled"
                            commandText6 = commandText6 & ",@IsBilled"
                        End If
                        If _timeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", _timeTracking.BillableStatus)
                            commandText5 = commandText5 & ",BillableStatus"
                            commandText6 = commandText6 & ",@BillableStatus"
                        End If
                        If _timeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _timeTracking.ExternalGUID)
                            commandText5 = commandText5 & ",ExternalGUID"
                            commandText6 = commandText6 & ",@ExternalGUID"
                        End If
                        ' In the insert branch UserData is included whenever it is non-empty, and
                        ' no LSData column is written here.
                        If _timeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _timeTracking.UserData)
                            commandText5 = commandText5 & ",UserData"
                            commandText6 = commandText6 & ",@UserData"
                        End If
                        ' TrimStart strips the leading comma that remains when TxnID was empty.
                        ' For example, with only TimeCreated and Notes set, ",TimeCreated,Notes"
                        ' becomes "TimeCreated,Notes", and the values become
                        ' "@TimeCreated,@Notes".
                        commandText2 = commandText2 & commandText5.TrimStart(","c) & " ) VALUES ( " & commandText6.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = commandText2
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Counts INSERT statements run, matching how gRowsUpdated counts updates.
                    GlobalVariable.gRowsAdded += 1
                End If
            Catch ex As Exception
                ' Disposes whichever command was last assigned to the field, whether the failure
                ' came from the SELECT, from a conversion while building the statement, or from
                ' executing it.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' commandText2 is cleared at the start of each record. The logged SQL is therefore
                ' empty if the SELECT failed, and otherwise shows the fragments built up to the
                ' failing field. The INSERT text holds only its opening until the lists are
                ' joined.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _timeTracking.TxnID & ". " & commandText2 & " " & ex.Message, gMyName, False)
                ' After logging and reporting, control falls out of the Catch and the loop
                ' continues with the next record.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

#End Region


End Class
