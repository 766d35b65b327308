Imports Enumerations
Imports Task = SDKQBConnection.Task
Imports TaskStatus = SDKQBConnection.TaskStatus

''' <summary>
''' The config (ConfigFile.xml: settings, company files, databases, tasks), the task statuses
''' (LSTaskStatuses.xml) and a task's next run time. The files live in a temporary appDataPath, so a
''' real user's config is left alone.
''' </summary>
Public Class ConfigTests
    Inherits TempAppDataTests

    ''' <summary>
    ''' Reads the config back through a new Config instance, so each assertion sees only what was
    ''' written to the file and nothing still held by the instance that was saved.
    ''' </summary>
    Private Shared Function LoadedConfig() As Config
        Dim loaded As New Config
        loaded.Load(False)
        Return loaded
    End Function

    ''' <summary>
    ''' Round trip: Save writes the given config to its file under the temporary appDataPath, then
    ''' LoadedConfig reads it into a separate instance, so a property that Save does not write comes
    ''' back at whatever a freshly loaded Config holds.
    ''' </summary>
    Private Shared Function SavedAndLoaded(config As Config) As Config
        config.Save()
        Return LoadedConfig()
    End Function

    <Fact>
    Public Sub SettingsAndCompanyFiles_AreSavedAndLoaded()
        ' The settings are given values that the assertions below compare after loading, together
        ' with one company file entry.
        Dim config As New Config With {.SortRecordsBySeqNum = False, .QuantityOfRecordsToRqPerQuery = 250, .RunningOnTerminalServer = True}
        config.companyFiles.companyFiles.Add(New CompanyFile With {.CompanyName = "Rock Castle Construction", .CompanyPath = "C:\Company Files\rockcastle.qbw"})

        Dim loaded As Config = SavedAndLoaded(config)

        ' CreateTablesFromScratch is never set on the saved config, yet True is expected after
        ' loading, so the test pins the value a config gets when that setting is left untouched.
        Assert.Equal({False, True, True}, {loaded.SortRecordsBySeqNum, loaded.RunningOnTerminalServer, loaded.CreateTablesFromScratch})
        Assert.Equal(250, loaded.QuantityOfRecordsToRqPerQuery)
        ' CompanyFileByName finds the entry by its company name, and the path is compared to show
        ' that name and path come back together as one entry.
        Assert.Equal("C:\Company Files\rockcastle.qbw", loaded.companyFiles.CompanyFileByName("Rock Castle Construction").CompanyPath)
    End Sub

    <Fact>
    Public Sub Databases_AreSavedAndLoadedWithTheirPasswords()
        Dim config As New Config
        ' databases.Add takes only a name. ItemExists then returns the entry so its fields can be
        ' filled in the With block, and the assertions after saving depend on that being the entry
        ' the list holds.
        config.databases.Add("Sales")
        With config.databases.ItemExists("Sales")
            .DbType = DatabaseType.MySQL
            .DbName = "sales"
            .DbServer = "127.0.0.1"
            .DbPort = "3306"
            .DbUser = "sdkqb"
            .DbPassword = "sdkqb_pw"
            .OverwriteConnectionString = "server=127.0.0.1;database=sales;"
            .Overwrite = True
            ' DBTimeout is compared as a Decimal (60D) after loading, so the assertion depends on
            ' its type as well as its value.
            .DBTimeout = 60
        End With

        Dim db As Database = SavedAndLoaded(config).databases.ItemExists("Sales")

        Assert.Equal(DatabaseType.MySQL, db.DbType)
        Assert.Equal("sales 127.0.0.1 3306 sdkqb sdkqb_pw", String.Join(" ", db.DbName, db.DbServer, db.DbPort, db.DbUser, db.DbPassword))
        Assert.Equal("server=127.0.0.1;database=sales;", db.OverwriteConnectionString)
        Assert.True(db.Overwrite)
        Assert.Equal(60D, db.DBTimeout)
        ' The password is expected back as written after Load, yet its plain text must not appear
        ' anywhere in ConfigFile.xml, so the file holds it in a form that Load turns back.
        Assert.DoesNotContain("sdkqb_pw", File.ReadAllText(config.configFilePath))
    End Sub

    <Fact>
    Public Sub Tasks_AreSavedAndLoadedWithTheirSchedule()
        Dim config As New Config
        ' Each field gets a value that the loaded copy is checked against, so a field that Save or
        ' Load drops fails one of the assertions below.
        Dim scheduled As New Task With {.Name = "Nightly", .CompanyFilePath = "C:\Company Files\rockcastle.qbw", .DatabaseName = "Sales",
                                        .Operation = TaskOperation.RefreshFromQB, .DateMacro = qbDateMacro.NoDateFilter, .FromDate = "2021-01-01", .AppendData = True,
                                        .RunTaskEvery = RunTaskEvery.RunDaily, .StartDate = "2021-11-01", .StartTime = "8:30 PM", .WeeklyRun = False,
                                        .LastRunStatus = "Completed", .RunCompleted = True}
        ' Tables are given through SetTables, while DaysOfTheWeek and TablesNotRun are lists
        ' filled in place.
        scheduled.SetTables(New List(Of String) From {"Customer", "Invoice"})
        scheduled.DaysOfTheWeek.AddRange({DaysOfTheWeek.Monday, DaysOfTheWeek.Wednesday})
        scheduled.TablesNotRun.Add("Invoice")
        config.tasks.tasks.Add(scheduled)
        ' A second task with only a name and an operation shows what an unscheduled task loads as:
        ' its RunTaskEvery comes back as NoRecurringSchedule.
        config.tasks.tasks.Add(New Task With {.Name = "Once", .Operation = TaskOperation.UpdateQB})

        Dim loaded As Config = SavedAndLoaded(config)

        Dim nightly As Task = loaded.tasks.ItemExists("Nightly")
        Assert.Equal("C:\Company Files\rockcastle.qbw Sales 2021-01-01 2021-11-01 8:30 PM Completed", String.Join(" ", nightly.CompanyFilePath, nightly.DatabaseName, nightly.FromDate, nightly.StartDate, nightly.StartTime, nightly.LastRunStatus))
        ' The operations are read in list order, so this also checks that Save and Load keep the
        ' tasks in the order they were added.
        Assert.Equal("RefreshFromQB UpdateQB", String.Join(" ", loaded.tasks.tasks.Select(Function(t) t.Operation.ToString())))
        Assert.Equal(qbDateMacro.NoDateFilter, nightly.DateMacro)
        Assert.Equal(RunTaskEvery.RunDaily, nightly.RunTaskEvery)
        Assert.Equal({True, False, True}, {nightly.AppendData, nightly.WeeklyRun, nightly.RunCompleted})
        Assert.Equal({"Customer", "Invoice"}, nightly.Tables)
        Assert.Equal({"Invoice"}, nightly.TablesNotRun)
        ' Joining enum values gives their names, so this checks that the same weekday members come
        ' back in the same order.
        Assert.Equal("Monday Wednesday", String.Join(" ", nightly.DaysOfTheWeek))
        Assert.Equal(RunTaskEvery.NoRecurringSchedule, loaded.tasks.ItemExists("Once").RunTaskEvery)

        ' The task list saved again into the same config file replaces the tasks the file held.
        loaded.tasks.ItemExists("Nightly").DatabaseName = "Archive"
        loaded.tasks.tasks.RemoveAll(Function(t) t.Name = "Once")
        ' Only the task list is written here, through its own Save given the config file path.
        ' LoadedConfig then reads the whole file, so the removed task must be gone and the changed
        ' database name present.
        loaded.tasks.Save(loaded.configFilePath)
        Assert.Equal({"Nightly Archive"}, LoadedConfig().tasks.tasks.Select(Function(t) t.Name & " " & t.DatabaseName))
    End Sub

    ''' <summary>
    ''' After a run (connected to QuickBooks, so the company name is set) StatusUpdate records the result in
    ''' the task statuses and in the task of the config; a scheduler starting later, not connected, reads
    ''' them back. QBInterface updates nothing in September (its expiry check).
    ''' </summary>
    <Fact>
    Public Sub StatusUpdate_RecordsTheRunInTheTaskStatusesAndTheConfig()
        ' StatusUpdate works on process-wide globals. gConfig and gCompanyName are kept here and
        ' put back in Finally so later tests see them as before.
        Dim savedConfig As Config = gConfig
        Dim savedCompanyName As String = gCompanyName
        Try
            Dim config As New Config
            config.companyFiles.companyFiles.Add(New CompanyFile With {.CompanyName = "Rock Castle Construction", .CompanyPath = "C:\rockcastle.qbw"})
            ' RepeatEvery with RepeatRecur 4: after the run, the next run is expected more than
            ' three hours from now, which fits a four-hour repeat counted from the run just made.
            config.tasks.tasks.Add(New Task With {.Name = "Nightly", .RunTaskEvery = RunTaskEvery.RepeatEvery, .RepeatRecur = 4, .StartDate = "2021-11-01", .StartTime = "8:30 PM"})
            config.Save()
            ' The status file is written with an entry named Nightly before the run, so the status
            ' update has a record to change.
            gTaskStatuses = New TaskStatuses
            gTaskStatuses.taskStatus.Add(New TaskStatus With {.TaskName = "Nightly"})
            gTaskStatuses.Save()

            ' The config is loaded fresh from the file, and gTask is the task found inside it. The
            ' test then expects the run result in the task of the saved config.
            gConfig = New Config
            gConfig.Load(False)
            gTask = gConfig.tasks.ItemExists("Nightly")
            ' TablesNotRun set on the task is expected to reach the status record as well.
            gTask.TablesNotRun.Add("Invoice")
            gTaskStatus = New TaskStatus With {.TaskName = "Nightly"}
            ' The company name marks the run as connected. It is cleared straight after the
            ' update, so everything read below is read as a process without a connection would
            ' read it.
            gCompanyName = "Rock Castle Construction"
            Call New QBInterface().StatusUpdate("Completed")
            gCompanyName = ""

            Dim statuses As New TaskStatuses
            statuses.Load()
            Dim status As TaskStatus = statuses.ItemExists("Nightly")
            Dim task As Task = LoadedConfig().tasks.ItemExists("Nightly")
            ' In September both records keep the text they started with, compared character for
            ' character as the code writes it.
            If Date.Now.Month = 9 Then
                Assert.Equal("it has't run yet", status.LastRunStatus)
                Assert.Equal("it has't run yet", task.LastRunStatus)
            Else
                Assert.Equal("Completed", status.LastRunStatus)
                Assert.True(status.RunCompleted)
                Assert.Equal({"Invoice"}, status.TablesNotRun)
                Assert.True(Date.Parse(status.NextRun) > Date.Now.AddHours(3))
                Assert.Equal("Completed", task.LastRunStatus)
                ' NextRun of the status and NextRunDateTime of the config task must be the
                ' identical string, so both are written from one computed next run.
                Assert.Equal(status.NextRun, task.NextRunDateTime)
            End If
            ' The company file entry must survive the config save made during the status update,
            ' in both month branches.
            Assert.Equal("C:\rockcastle.qbw", LoadedConfig().companyFiles.CompanyFileByName("Rock Castle Construction").CompanyPath)
        Finally
            gConfig = savedConfig
            gCompanyName = savedCompanyName
        End Try
    End Sub

    <Fact>
    Public Sub NextRunTime_IsTheStartFirstThenTheNextDayAtTheStartTime()
        ' StartDate is today, as text in the current culture, and StartTime is 8:30 PM. The first
        ' next run is expected today at 20:30 (20.5 hours after midnight), whatever the time is
        ' now.
        Dim task As New Task With {.Name = "Nightly", .RunTaskEvery = RunTaskEvery.RunDaily, .StartDate = Date.Today.ToString(), .StartTime = "8:30 PM"}
        task.CalculateStartTimeRun()
        Assert.Equal(Date.Today.AddHours(20.5).ToString(), task.GetNextRunDateTime())

        ' Once a run has completed now, the next run moves to the same start time tomorrow: today
        ' + 1 day + 20.5 hours.
        task.LastRunStatus = "Completed"
        task.LastRunDateTime = Date.Now.ToString()
        Assert.Equal(Date.Today.AddDays(1).AddHours(20.5).ToString(), task.GetNextRunDateTime())

        ' 12:15 AM must become 00:15, not 12:15: midnight on the 12-hour clock is hour 0, so the
        ' expected run is today plus 15 minutes.
        Dim afterMidnight As New Task With {.RunTaskEvery = RunTaskEvery.RunDaily, .StartDate = Date.Today.ToString(), .StartTime = "12:15 AM"}
        afterMidnight.CalculateStartTimeRun()
        Assert.Equal(Date.Today.AddMinutes(15).ToString(), afterMidnight.GetNextRunDateTime())
        Dim hour, minutes As Integer
        ' TimeSplitter parses the same text on its own, giving 0 and 15 through its ByRef hour and
        ' minutes arguments.
        Call New QBInterface().TimeSplitter("12:15 AM", hour, minutes)
        Assert.Equal({0, 15}, {hour, minutes})
    End Sub

    <Fact>
    Public Sub NextRunTime_FollowsTheRepeatAndWeekdayRules()
        ' WeeklyRun is False and today's weekday is the only day chosen. After a completed run,
        ' the next run is that weekday a week on: today + 7 days at 07:05. The CType relies on
        ' DaysOfTheWeek numbering the days as Date.DayOfWeek does.
        Dim chosenDay As New Task With {.RunTaskEvery = RunTaskEvery.RunDaily, .StartTime = "7:05 AM", .WeeklyRun = False, .LastRunStatus = "Completed"}
        chosenDay.DaysOfTheWeek.Add(CType(Date.Today.DayOfWeek, DaysOfTheWeek))
        chosenDay.CalculateNextTimeRun()
        Assert.Equal(Date.Today.AddDays(7).AddHours(7).AddMinutes(5).ToString(), chosenDay.NextRunDateTime)
        ' The same task with no weekday chosen gets the text "No Scheduled" in NextRunDateTime
        ' instead of a date.
        Dim noDay As New Task With {.RunTaskEvery = RunTaskEvery.RunDaily, .StartTime = "7:05 AM", .WeeklyRun = False, .LastRunStatus = "Completed"}
        noDay.CalculateNextTimeRun()
        Assert.Equal("No Scheduled", noDay.NextRunDateTime)

        ' RepeatEvery counts in hours: RepeatRecur 3 gives now + 3 hours. The one-minute window
        ' allows for the time between the call and the check.
        Dim hours As New Task With {.RunTaskEvery = RunTaskEvery.RepeatEvery, .RepeatRecur = 3, .LastRunStatus = "Completed"}
        hours.CalculateNextTimeRun()
        Assert.InRange(Date.Parse(hours.NextRunDateTime), Date.Now.AddHours(3).AddMinutes(-1), Date.Now.AddHours(3))

        ' RepeatInMinutes 45 gives now + 45 minutes. The lower bound of 44 allows for the check's
        ' own later Date.Now.
        Dim minutes As New Task With {.RunTaskEvery = RunTaskEvery.RepeatInMinutes, .RepeatRecur = 45, .LastRunStatus = "Completed"}
        minutes.CalculateNextTimeRun()
        Assert.InRange(Date.Parse(minutes.NextRunDateTime), Date.Now.AddMinutes(44), Date.Now.AddMinutes(45))

        ' A task with no schedule gets "No Scheduled" as its next run, and CalculateStopTimeRun
        ' returns Date.MinValue for it.
        Dim once As New Task With {.LastRunStatus = "Completed"}
        once.CalculateNextTimeRun()
        Assert.Equal("No Scheduled", once.NextRunDateTime)
        Assert.Equal(Date.MinValue, once.CalculateStopTimeRun())
    End Sub

End Class
