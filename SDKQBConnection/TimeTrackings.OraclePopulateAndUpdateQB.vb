' Writes QuickBooks time-tracking entries into an Oracle timetracking table, and sends changed
' database rows back to QuickBooks, as two members of the TimeTrackings partial class.
' OraclePopulate walks a list of TimeTracking objects. For each entry it chooses between UPDATE
' and INSERT with a COUNT query on TxnID, then builds the statement from only the non-empty fields
' and binds each value as an Oracle parameter. UpdateQB goes the other way: it gathers rows marked
' for update, add and delete into timeTrackingListToUpd, then hands each one to DeleteRecords,
' AddRecords or ModRecords according to its Operation value. Both methods share progress and
' cancel state through globals such as gCancel, gRecordSent and the row counters, and they report
' through StatusEvent, RecordEvent and CancelEvent.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client  'Install-Package Oracle.ManagedDataAccess

Partial Public Class TimeTrackings

    '***********************************************************************************
    'populate Oracle
    '***********************************************************************************
    Private Sub OraclePopulate(ByVal _timeTrackingList As List(Of TimeTracking))

        ' ssqlUpd holds whichever statement is being built, UPDATE or INSERT, and is also written
        ' to the error log, so a failure logs the text only as far as it had been built.
        Dim ssqlSel As String = ""
        Dim ssqlUpd As String = ""
        ' sSQLCmd1 collects the INSERT column list and sSQLCmd2 the matching placeholder list,
        ' kept in the same order so that column and value line up.
        Dim sSQLCmd1 As String = ""
        Dim sSQLCmd2 As String = ""
        ' flagIfExist is declared once outside the loop and starts at 0, so if the existence check
        ' is skipped for the very first entry, 0 > 0 is false and that entry is inserted.
        Dim flagIfExist As Object = 0

        ' Each entry has its own Try, so an error in one entry is logged and the loop moves on to
        ' the next; only cancellation ends the loop early.
        For Each objRet In _timeTrackingList
            Try

                ' Cancellation is checked before any work on the entry, so entries already written
                ' stay written and the remaining ones are left untouched, with no counters
                ' changed.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent counts entries attempted, not entries written: it rises before any
                ' SQL runs, so entries that later fail are counted too, and together with
                ' gtotalRecord it drives the progress sent through RecordEvent.
                gRecordSent = gRecordSent + 1

                ssqlUpd = ""
                RaiseEvent StatusEvent("Sending to database: TimeTracking")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when user data fields are supported, no append
                ' mode is set or a refresh is writing. Otherwise the choice between update and insert rests on the
                ' previous value of flagIfExist.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) gives the number of rows already holding this TxnID; any value
                    ' above zero sends the entry down the UPDATE path.
                    ssqlSel = "SELECT COUNT(*) FROM timetracking WHERE TxnID = :TxnID"
                    commandOracle = New OracleCommand(ssqlSel, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", objRet.TxnID))
                    ' The scalar result goes straight into the Object variable and is compared
                    ' with 0 by late binding in the test below.
                    flagIfExist = commandOracle.ExecuteScalar()
                    ' The query command is released before a new command is created for the write,
                    ' since both use the same commandOracle field.
                    commandOracle.Dispose()
                End If

                ' A count above one still takes the update path, and the UPDATE then changes every
                ' row that carries this TxnID.
                If flagIfExist > 0 Then

                    ' Only the TimeCreated fragment has no leading comma. Without TimeCreated the
                    ' leading comma is removed once the SET list is built. With TimeCreated, Notes and TxnID
                    ' filled, the text becomes "UPDATE timetracking Set
                    ' TimeCreated=:TimeCreated,Notes=:Notes,LSData=:LSData WHERE TxnID=:TxnID".
                    ssqlUpd = "UPDATE timetracking Set "
                    ' Connection and text are set only after all parameters are added; this order
                    ' is fine because nothing runs until ExecuteNonQuery.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' A field is written only when its text is non-empty, so an empty field
                        ' leaves the stored column as it was rather than clearing it.
                        ' Convert.ToDateTime uses the current culture, and an unparseable date
                        ' throws and sends the entry to the Catch.
                        If objRet.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(objRet.TimeCreated)))
                            ssqlUpd = ssqlUpd + "TimeCreated=:TimeCreated"
                        End If

                        If objRet.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(objRet.TimeModified)))
                            ssqlUpd = ssqlUpd + ",TimeModified=:TimeModified"
                        End If

                        If objRet.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", objRet.EditSequence))
                            ssqlUpd = ssqlUpd + ",EditSequence=:EditSequence"
                        End If

                        If objRet.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", objRet.TxnNumber))
                            ssqlUpd = ssqlUpd + ",TxnNumber=:TxnNumber"
                        End If

                        If objRet.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(objRet.TxnDate)))
                            ssqlUpd = ssqlUpd + ",TxnDate=:TxnDate"
                        End If

                        If objRet.EntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_ListID", objRet.EntityRef_ListID))
                            ssqlUpd = ssqlUpd + ",EntityRef_ListID=:EntityRef_ListID"
                        End If

                        If objRet.EntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_FullName", objRet.EntityRef_FullName))
                            ssqlUpd = ssqlUpd + ",EntityRef_FullName=:EntityRef_FullName"
                        End If

                        If objRet.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", objRet.CustomerRef_ListID))
                            ssqlUpd = ssqlUpd + ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If

                        If objRet.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", objRet.CustomerRef_FullName))
                            ssqlUpd = ssqlUpd + ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If

                        If objRet.ItemServiceRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemServiceRef_ListID", objRet.ItemServiceRef_ListID))
                            ssqlUpd = ssqlUpd + ",ItemServiceRef_ListID=:ItemServiceRef_ListID"
                        End If

                        If objRet.ItemServiceRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemServiceRef_FullName", objRet.ItemServiceRef_FullName))
                            ssqlUpd = ssqlUpd + ",ItemServiceRef_FullName=:ItemServiceRef_FullName"
                        End If

                        If objRet.Rate <> "" Then
                            ' Rate is parsed as Decimal with the invariant culture. Text in a
                            ' different number format throws here, before any SQL runs for this
                            ' entry.
                            .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(objRet.Rate, Globalization.CultureInfo.InvariantCulture)))
                            ssqlUpd = ssqlUpd + ",Rate=:Rate"
                        End If

                        If objRet.Duration <> "" Then
                            ' Duration is bound as text without conversion, unlike the date fields
                            ' and Rate.
                            .Parameters.Add(New OracleParameter("Duration", objRet.Duration))
                            ssqlUpd = ssqlUpd + ",Duration=:Duration"
                        End If

                        If objRet.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", objRet.ClassRef_ListID))
                            ssqlUpd = ssqlUpd + ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        If objRet.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", objRet.ClassRef_FullName))
                            ssqlUpd = ssqlUpd + ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        If objRet.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayrollItemWageRef_ListID", objRet.PayrollItemWageRef_ListID))
                            ssqlUpd = ssqlUpd + ",PayrollItemWageRef_ListID=:PayrollItemWageRef_ListID"
                        End If

                        If objRet.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayrollItemWageRef_FullName", objRet.PayrollItemWageRef_FullName))
                            ssqlUpd = ssqlUpd + ",PayrollItemWageRef_FullName=:PayrollItemWageRef_FullName"
                        End If

                        If objRet.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", objRet.Notes))
                            ssqlUpd = ssqlUpd + ",Notes=:Notes"
                        End If

                        If objRet.IsBillable <> "" Then
                            .Parameters.Add(New OracleParameter("IsBillable", objRet.IsBillable))
                            ssqlUpd = ssqlUpd + ",IsBillable=:IsBillable"
                        End If

                        If objRet.IsBilled <> "" Then
                            .Parameters.Add(New OracleParameter("IsBilled", objRet.IsBilled))
                            ssqlUpd = ssqlUpd + ",IsBilled=:IsBilled"
                        End If

                        If objRet.BillableStatus <> "" Then
                            .Parameters.Add(New OracleParameter("BillableStatus", objRet.BillableStatus))
                            ssqlUpd = ssqlUpd + ",BillableStatus=:BillableStatus"
                        End If

                        If objRet.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", objRet.ExternalGUID))
                            ssqlUpd = ssqlUpd + ",ExternalGUID=:ExternalGUID"
                        End If


                        ' LSData is always set to an empty string on update, so the SET list is
                        ' never empty; with every optional field empty the text becomes "UPDATE
                        ' timetracking Set LSData=:LSData WHERE TxnID=:TxnID" after the Replace.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        ssqlUpd = ssqlUpd + ",LSData=:LSData"
                        ' The Replace runs after LSData is appended so that it also covers the
                        ' case where no optional field was set, and it runs before UserData, which
                        ' always follows LSData and never opens the list.
                        ssqlUpd = ssqlUpd.Replace("UPDATE timetracking Set ,", "UPDATE timetracking Set ")
                        If objRet.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", objRet.UserData))
                            ssqlUpd = ssqlUpd + ",UserData=:UserData"
                        End If


                        ' TxnID is added last because its placeholder is last in the text; with
                        ' positional binding, adding it earlier would bind the key value to a SET
                        ' column. A Nothing TxnID is passed as an empty string.
                        .Parameters.Add(New OracleParameter("TxnID", If(objRet.TxnID, "")))
                        ssqlUpd = ssqlUpd + " WHERE TxnID=:TxnID"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = ssqlUpd
                    End With
                    ' gRowsUpdated rises only after ExecuteNonQuery returns without error; the
                    ' number of rows it reports as affected is not checked.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated += 1

                Else

                    sSQLCmd1 = ""
                    sSQLCmd2 = ""
                    ' Until the two lists are joined, ssqlUpd holds only this prefix, so an error
                    ' raised while binding values logs just "INSERT INTO timetracking ( ".
                    ssqlUpd = "INSERT INTO timetracking ( "

                    commandOracle = New OracleCommand
                    With commandOracle
                        ' Positional binding applies here too, so each parameter must be added in
                        ' the same order as its column and placeholder. TxnID is the only fragment
                        ' without a leading comma; without TxnID both lists' leading comma is
                        ' trimmed when the statement is put together.
                        .Parameters.Clear()
                        If objRet.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", objRet.TxnID))
                            sSQLCmd1 = sSQLCmd1 + "TxnID"
                            sSQLCmd2 = sSQLCmd2 + ":TxnID"
                        End If

                        If objRet.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(objRet.TimeCreated)))
                            sSQLCmd1 = sSQLCmd1 + ",TimeCreated"
                            sSQLCmd2 = sSQLCmd2 + ",:TimeCreated"
                        End If

                        If objRet.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(objRet.TimeModified)))
                            sSQLCmd1 = sSQLCmd1 + ",TimeModified"
                            sSQLCmd2 = sSQLCmd2 + ",:TimeModified"
                        End If

                        If objRet.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", objRet.EditSequence))
                            sSQLCmd1 = sSQLCmd1 + ",EditSequence"
                            sSQLCmd2 = sSQLCmd2 + ",:EditSequence"
                        End If

                        If objRet.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", objRet.TxnNumber))
                            sSQLCmd1 = sSQLCmd1 + ",TxnNumber"
                            sSQLCmd2 = sSQLCmd2 + ",:TxnNumber"
                        End If

                        If objRet.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(objRet.TxnDate)))
                            sSQLCmd1 = sSQLCmd1 + ",TxnDate"
                            sSQLCmd2 = sSQLCmd2 + ",:TxnDate"
                        End If

                        If objRet.EntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_ListID", objRet.EntityRef_ListID))
                            sSQLCmd1 = sSQLCmd1 + ",EntityRef_ListID"
                            sSQLCmd2 = sSQLCmd2 + ",:EntityRef_ListID"
                        End If

                        If objRet.EntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_FullName", objRet.EntityRef_FullName))
                            sSQLCmd1 = sSQLCmd1 + ",EntityRef_FullName"
                            sSQLCmd2 = sSQLCmd2 + ",:EntityRef_FullName"
                        End If

                        If objRet.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", objRet.CustomerRef_ListID))
                            sSQLCmd1 = sSQLCmd1 + ",CustomerRef_ListID"
                            sSQLCmd2 = sSQLCmd2 + ",:CustomerRef_ListID"
                        End If

                        If objRet.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", objRet.CustomerRef_FullName))
                            sSQLCmd1 = sSQLCmd1 + ",CustomerRef_FullName"
                            sSQLCmd2 = sSQLCmd2 + ",:CustomerRef_FullName"
                        End If

                        If objRet.ItemServiceRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemServiceRef_ListID", objRet.ItemServiceRef_ListID))
                            sSQLCmd1 = sSQLCmd1 + ",ItemServiceRef_ListID"
                            sSQLCmd2 = sSQLCmd2 + ",:ItemServiceRef_ListID"
                        End If

                        If objRet.ItemServiceRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemServiceRef_FullName", objRet.ItemServiceRef_FullName))
                            sSQLCmd1 = sSQLCmd1 + ",ItemServiceRef_FullName"
                            sSQLCmd2 = sSQLCmd2 + ",:ItemServiceRef_FullName"
                        End If

                        If objRet.Rate <> "" Then
                            ' Rate uses the same invariant-culture Decimal parse as the update
                            ' branch, so the two paths accept the same number text.
                            .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(objRet.Rate, Globalization.CultureInfo.InvariantCulture)))
                            sSQLCmd1 = sSQLCmd1 + ",Rate"
                            sSQLCmd2 = sSQLCmd2 + ",:Rate"
                        End If

                        If objRet.Duration <> "" Then
                            .Parameters.Add(New OracleParameter("Duration", objRet.Duration))
                            sSQLCmd1 = sSQLCmd1 + ",Duration"
                            sSQLCmd2 = sSQLCmd2 + ",:Duration"
                        End If

                        If objRet.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", objRet.ClassRef_ListID))
                            sSQLCmd1 = sSQLCmd1 + ",ClassRef_ListID"
                            sSQLCmd2 = sSQLCmd2 + ",:ClassRef_ListID"
                        End If

                        If objRet.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", objRet.ClassRef_FullName))
                            sSQLCmd1 = sSQLCmd1 + ",ClassRef_FullName"
                            sSQLCmd2 = sSQLCmd2 + ",:ClassRef_FullName"
                        End If

                        If objRet.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayrollItemWageRef_ListID", objRet.PayrollItemWageRef_ListID))
                            sSQLCmd1 = sSQLCmd1 + ",PayrollItemWageRef_ListID"
                            sSQLCmd2 = sSQLCmd2 + ",:PayrollItemWageRef_ListID"
                        End If

                        If objRet.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayrollItemWageRef_FullName", objRet.PayrollItemWageRef_FullName))
                            sSQLCmd1 = sSQLCmd1 + ",PayrollItemWageRef_FullName"
                            sSQLCmd2 = sSQLCmd2 + ",:PayrollItemWageRef_FullName"
                        End If

                        If objRet.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", objRet.Notes))
                            sSQLCmd1 = sSQLCmd1 + ",Notes"
                            sSQLCmd2 = sSQLCmd2 + ",:Notes"
                        End If

                        If objRet.IsBillable <> "" Then
                            .Parameters.Add(New OracleParameter("IsBillable", objRet.IsBillable))
                            sSQLCmd1 = sSQLCmd1 + ",IsBillable"
                            sSQLCmd2 = sSQLCmd2 + ",:IsBillable"
                        End If

                        If objRet.IsBilled <> "" Then
                            .Parameters.Add(New OracleParameter("IsBilled", objRet.IsBilled))
                            sSQLCmd1 = sSQLCmd1 + ",IsBilled"
                            sSQLCmd2 = sSQLCmd2 + ",:IsBilled"
                        End If

                        If objRet.BillableStatus <> "" Then
                            .Parameters.Add(New OracleParameter("BillableStatus", objRet.BillableStatus))
                            sSQLCmd1 = sSQLCmd1 + ",BillableStatus"
                            sSQLCmd2 = sSQLCmd2 + ",:BillableStatus"
                        End If

                        If objRet.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", objRet.ExternalGUID))
                            sSQLCmd1 = sSQLCmd1 + ",ExternalGUID"
                            sSQLCmd2 = sSQLCmd2 + ",:ExternalGUID"
                        End If

                        ' UserData is included on insert whenever present; LSData, which every
                        ' update sets, is not part of the INSERT.
                        If objRet.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", objRet.UserData))
                            sSQLCmd1 = sSQLCmd1 + ",UserData"
                            sSQLCmd2 = sSQLCmd2 + ",:UserData"
                        End If

                        ' Example: with only TxnID, TxnDate and Notes filled, the lists are
                        ' "TxnID,TxnDate,Notes" and ":TxnID,:TxnDate,:Notes", giving "INSERT INTO
                        ' timetracking ( TxnID,TxnDate,Notes ) VALUES ( :TxnID,:TxnDate,:Notes )".
                        ' TrimStart changes something only when TxnID is empty.
                        ssqlUpd = ssqlUpd + sSQLCmd1.TrimStart(","c) + " ) VALUES ( " + sSQLCmd2.TrimStart(","c) + " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = ssqlUpd
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    ' gRowsAdded rises only once the INSERT has run without error.
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' The command of the failed step is released here, because the Dispose calls
                ' inside the Try are skipped when a step throws.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()

                ' The log line carries the TxnID and the SQL text as built so far; the text is
                ' empty if the existence query failed, since ssqlUpd is cleared at the start of
                ' each entry.
                glog.LogEntry(gError, "Error Populating Oracle " + " db. TxnID:" + objRet.TxnID + ". " + ssqlUpd + " " + ex.Message, gMyName)
                ' The error is also recorded under TableNameQB, and the loop then goes on with the
                ' next entry.
                Module_SDKCore.NewError(TableNameQB, "Populating Oracle " + " db", ex.Message)

            End Try

        Next

    End Sub

    '***********************************************************************************
    'UpdateQB
    '***********************************************************************************
    Public Function UpdateQB() As Boolean


        ' Returns True only when the whole list was gone through without cancellation; a cancel,
        ' or an error outside the per-entry handling, returns False and skips TraceUpdateSave.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. TimeTracking table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. TimeTracking table.")

            ' gRecordSent is reset so that progress for this run starts from zero.
            gRecordSent = 0
            ' ctr is the 1-based position of the entry in timeTrackingListToUpd and is passed to
            ' AddRecords and ModRecords. It rises for every entry, failed or not, so the third
            ' entry gets 3 even if the second one threw.
            Dim ctr As Integer = 1

            ' Both lists of string pairs are replaced with empty ones at the start of each run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' The list is rebuilt on each call, so entries from an earlier run are not sent again.
            timeTrackingListToUpd = New List(Of TimeTracking)

            Dim ObjType1 As TimeTracking

            'timeTracking
            'get update records form selected table
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A Nothing reader means there are no rows of that kind; each row read becomes a
            ' TimeTracking filled by SetDataFromDB.
            If Not dataReaderObject Is Nothing Then
                While (dataReaderObject.Read())
                    ObjType1 = New TimeTracking
                    ObjType1.SetDataFromDB(dataReaderObject)
                    timeTrackingListToUpd.Add(ObjType1)
                End While
                ' Each reader is closed before the shared dataReaderObject field is reassigned to
                ' the next query.
                dataReaderObject.Close()
            End If

            'get add records form selected table
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While (dataReaderObject.Read())
                    ObjType1 = New TimeTracking
                    ObjType1.SetDataFromDB(dataReaderObject)
                    timeTrackingListToUpd.Add(ObjType1)
                End While
                dataReaderObject.Close()
            End If

            'get delete records form selected table
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While (dataReaderObject.Read())
                    ObjType1 = New TimeTracking
                    ObjType1.SetDataFromDB(dataReaderObject)
                    timeTrackingListToUpd.Add(ObjType1)
                End While
                dataReaderObject.Close()
            End If

            'update info about record
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            Else
                ' The three counts come from the table entry found by gCurrentTableNameDB, not by
                ' TableNameDB.
                gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
                gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
                gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            End If

            For Each objTimeTrackings In timeTrackingListToUpd
                Try
                    ' gIDKEYUpdating is set before the call so that the per-entry error handler
                    ' can report which entry failed.
                    gIDKEYUpdating = objTimeTrackings.TxnID
                    gUserData = objTimeTrackings.UserData 'keep UserData in the global var to bring it back to QB
                    ' Operation must match exactly, in lowercase; any other value runs none of the
                    ' three calls but still advances ctr.
                    If objTimeTrackings.Operation = "delete" Then
                        ' DeleteRecords receives no position, unlike the add and update calls.
                        DeleteRecords(objTimeTrackings)
                    End If
                    If objTimeTrackings.Operation = "add" Then
                        AddRecords(objTimeTrackings, ctr)
                    End If
                    If objTimeTrackings.Operation = "update" Then
                        ModRecords(objTimeTrackings, ctr)
                    End If

                    ctr = ctr + 1

                Catch ex As Exception
                    ctr = ctr + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks TimeTracking table. TxnID:" + objTimeTrackings.TxnID + ". " + ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    ' Continue For skips the cancel check below, so a cancel requested while an
                    ' entry fails is acted on only after a later entry completes without error; if
                    ' none does, the loop runs to the end.
                    Continue For

                End Try
                ' Cancellation is checked after each entry, so the entry in progress always
                ' finishes before the method returns False.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' TraceUpdateSave runs once, after every entry has been handled, including entries
            ' whose errors were caught.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            ' The reader is closed only if it is still open, since the error may have come in the
            ' middle of reading rows.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks TimeTracking table. " + ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False

        End Try

    End Function

End Class
