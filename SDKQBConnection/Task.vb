' Holds the settings of one task (company file, database, tables, query sizes, date filter) along
' with its schedule, and works out when the task should run. CalculateStartTimeRun builds
' StartRunDateTime from StartDate and StartTime. Until LastRunStatus moves off its initial text,
' GetNextRunDateTime returns that start value. After that, CalculateNextTimeRun derives
' NextRunDateTime from the clock, RunTaskEvery, RepeatRecur and, when WeeklyRun is false, the days
' checked by KnowIfRunThisDayOftheWeek. Dates are stored as strings from DateTime.ToString and
' read back with DateTime.Parse, so both steps follow the current culture.
Imports Enumerations

Public Class Task

    Public Name As String = ""
    Public CompanyFilePath As String = ""
    Public DatabaseName As String = ""
    Public Operation As TaskOperation
    Public Tables As New List(Of String)
    Public AmountRecordsPerQuery As Integer = 100
    Public NumberQBQueryWait As Integer = 10
    Public DateMacro As qbDateMacro = qbDateMacro.qbDateMacroAll
    Public FromDate As String = ""
    Public ToDate As String = ""
    Public AppendData As Boolean = False
    Public FilterSet As Boolean = False
    Public SupportSubTablesPopulate As Boolean = True
    Public StartDate As String = ""
    Public StartTime As String = ""
    Public StopTime As String = ""
    ''' <summary>
    ''' With NoRecurringSchedule, CalculateNextTimeRun sets NextRunDateTime to "No Scheduled",
    ''' CalculateStartTimeRun leaves StartRunDateTime untouched, and CalculateStopTimeRun returns
    ''' the default DateTime.
    ''' </summary>
    Public RunTaskEvery As RunTaskEvery = Enumerations.RunTaskEvery.NoRecurringSchedule
    ''' <summary>
    ''' Read as hours for RepeatEvery and as minutes for RepeatInMinutes; the other modes ignore it.
    ''' </summary>
    Public RepeatRecur As Long
    Public BeginTheTaskOn As BeginTheTask = Enumerations.BeginTheTask.AllOpeningPartialPagesOnly
    ''' <summary>
    ''' True lets every weekday match in KnowIfRunThisDayOftheWeek; false limits runs to the days
    ''' listed in DaysOfTheWeek.
    ''' </summary>
    Public WeeklyRun As Boolean = True
    Public DaysOfTheWeek As New List(Of DaysOfTheWeek)
    ''' <summary>
    ''' Holds either a date string written by DateTime.ToString or the literal "No Scheduled".
    ''' </summary>
    Public NextRunDateTime As String = ""
    Public StartRunDateTime As String = ""
    Public TablesNotRun As New List(Of String)
    Public RunCompleted As Boolean = False
    ''' <summary>
    ''' This exact text is compared in GetNextRunDateTime and CalculateNextTimeRun to detect a task
    ''' that has never run, so changing the default changes both checks.
    ''' </summary>
    Public LastRunStatus As String = "it has't run yet"
    Public LastRunDateTime As String = ""


    Public Function GetNextRunDateTime(Optional calculateNextRunDate As Boolean = False) As String
        Try

            ' Before the first run, the answer is the start time from CalculateStartTimeRun, which
            ' is empty if it has not been computed.
            If LastRunStatus = "it has't run yet" Then
                Return StartRunDateTime
            End If

            'if next date not null and last run date is not null
            If (NextRunDateTime <> "") And (LastRunDateTime <> "") Then
                ' Both strings are parsed here, so a stored "No Scheduled" or any unparseable text
                ' throws, and the catch returns "". When the last run is at or after the stored
                ' next run, control reaches the final Return and the old value comes back without
                ' being recalculated.
                If DateTime.Parse(LastRunDateTime) < DateTime.Parse(NextRunDateTime) Then
                    Return NextRunDateTime
                End If
            Else
                ' If either value is empty, a fresh value is computed from the current time first.
                CalculateNextTimeRun()
                Return NextRunDateTime
            End If

            Return NextRunDateTime

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: GetNextRunDateTime", gMyName, False)
            Return ""
        End Try
    End Function

    Public Sub SetNextRunDateTime(_value As String)
        ' Text that does not parse as a date is ignored, and the previous NextRunDateTime is kept.
        If DateTime.TryParse(_value, Nothing) = False Then
            Return
        Else
            NextRunDateTime = _value
        End If
    End Sub

    Public Sub CalculateNextTimeRun()

        Try

            ' Nothing is computed before the first run, because GetNextRunDateTime uses
            ' StartRunDateTime until then.
            If LastRunStatus = "it has't run yet" Then
                Return
            End If

            Dim _Year As Integer = 0
            Dim _Month As Integer = 0
            Dim _Day As Integer = 0
            Dim _Hour As Integer = 0
            Dim _Minute As Integer = 0
            Dim _nowdate As DateTime = DateTime.Now

            If RunTaskEvery <> RunTaskEvery.NoRecurringSchedule Then
                'Every day
                If RunTaskEvery = RunTaskEvery.RunDaily Then

                    ' Example: at Wed 15:30, with StartTime giving 08:00, the next run is Thu
                    ' 08:00, always the day after, whatever the time now.
                    If WeeklyRun Then
                        'Add one days 

                        Dim _date_ As DateTime = Now.AddDays(1)

                        ' The _Hour and _Minute passed here are the values then used to build the
                        ' run time.
                        TimeSplitter(StartTime, _Hour, _Minute)

                        _Year = _date_.Year
                        _Month = _date_.Month
                        _Day = _date_.Day

                        _nowdate = New DateTime(_Year, _Month, _Day, _Hour, _Minute, 0)

                        NextRunDateTime = _nowdate.ToString

                        Return

                    Else

                        ' Counter starts at 1, so today is never picked. Seven days hold every
                        ' weekday, so with no day chosen the search ends and there is no next run.
                        Dim Counter As Integer = 1
                        Dim founded As Boolean = False

                        While founded = False AndAlso Counter <= 7
                            Dim _date_ As DateTime = Now.AddDays(Counter)
                            founded = KnowIfRunThisDayOftheWeek(_date_.DayOfWeek.ToString)

                            If founded Then

                                TimeSplitter(StartTime, _Hour, _Minute)

                                _Year = _date_.Year
                                _Month = _date_.Month
                                _Day = _date_.Day

                                _nowdate = New DateTime(_Year, _Month, _Day, _Hour, _Minute, 0)

                                NextRunDateTime = _nowdate.ToString

                                Return

                            End If

                            Counter += 1
                        End While
                        ' Reached only when no day in the next seven passes
                        ' KnowIfRunThisDayOftheWeek.
                        NextRunDateTime = "No Scheduled"

                    End If

                End If

                If RunTaskEvery = RunTaskEvery.RepeatEvery Then

                    ' Example: at 10:15 with RepeatRecur 2, NextRunDateTime becomes 12:15, even if
                    ' that falls on a later day.
                    If WeeklyRun Then
                        'Add the repeat hours
                        NextRunDateTime = _nowdate.AddHours(RepeatRecur).ToString
                        Return
                    Else
                        'Check if next run is in the same day or will run the next available day selected
                        NextRunDateTime = _nowdate.AddHours(RepeatRecur).ToString

                        'if is the same day
                        If DateTime.Parse(NextRunDateTime).DayOfWeek = Now.DayOfWeek Then
                            ' The repeat stays on today, so no check against DaysOfTheWeek is
                            ' made.
                            Return

                        Else

                            Dim Counter As Integer = 1
                            Dim founded As Boolean = False
                            ' The search starts the day after the shifted time. Example: Mon 22:00
                            ' plus 3 hours is Tue 01:00, so Wed is the first candidate, and the
                            ' run time is set back to StartTime on the day found.
                            _nowdate = CDate(_nowdate.AddHours(RepeatRecur).ToString)

                            While founded = False AndAlso Counter <= 7
                                Dim _date_ As DateTime = _nowdate.AddDays(Counter)
                                founded = KnowIfRunThisDayOftheWeek(_date_.DayOfWeek.ToString)

                                If founded Then

                                    TimeSplitter(StartTime, _Hour, _Minute)

                                    _Year = _date_.Year
                                    _Month = _date_.Month
                                    _Day = _date_.Day

                                    _nowdate = New DateTime(_Year, _Month, _Day, _Hour, _Minute, 0)

                                    NextRunDateTime = _nowdate.ToString

                                    Return

                                End If

                                Counter += 1
                            End While
                            NextRunDateTime = "No Scheduled"


                        End If

                    End If

                End If

                If RunTaskEvery = RunTaskEvery.RepeatInMinutes Then

                    ' Example: at 10:15 with RepeatRecur 30, NextRunDateTime becomes 10:45.
                    If WeeklyRun Then
                        'Add the repeat minutes
                        NextRunDateTime = _nowdate.AddMinutes(RepeatRecur).ToString
                        Return
                    Else
                        'Check if next run is in the same day or will run the next available day selected
                        NextRunDateTime = _nowdate.AddMinutes(RepeatRecur).ToString

                        'if is the same day
                        If DateTime.Parse(NextRunDateTime).DayOfWeek = Now.DayOfWeek Then
                            Return

                        Else

                            Dim Counter As Integer = 1
                            Dim founded As Boolean = False
                            ' As in the hourly case, candidates begin one day after the shifted
                            ' time, and the day found runs at StartTime.
                            _nowdate = CDate(_nowdate.AddMinutes(RepeatRecur).ToString)

                            While founded = False AndAlso Counter <= 7
                                Dim _date_ As DateTime = _nowdate.AddDays(Counter)
                                founded = KnowIfRunThisDayOftheWeek(_date_.DayOfWeek.ToString)

                                If founded Then

                                    TimeSplitter(StartTime, _Hour, _Minute)

                                    _Year = _date_.Year
                                    _Month = _date_.Month
                                    _Day = _date_.Day

                                    _nowdate = New DateTime(_Year, _Month, _Day, _Hour, _Minute, 0)

                                    NextRunDateTime = _nowdate.ToString

                                    Return

                                End If

                                Counter += 1
                            End While
                            NextRunDateTime = "No Scheduled"

                        End If

                    End If

                End If

            Else
                NextRunDateTime = "No Scheduled"
                Return
            End If

        Catch ex As Exception
            ' On error, NextRunDateTime keeps whatever value it had before the call.
            glog.LogEntry(gError, ex.Message + ". Method: CalculateNextTimeRun", gMyName, False)
        End Try

    End Sub

    Public Sub CalculateStartTimeRun(Optional ByRef _StartRunDateTime As String = "")

        Try


            If RunTaskEvery = RunTaskEvery.NoRecurringSchedule Then
                Return
            End If

            Dim _Year As Integer = 0
            Dim _Month As Integer = 0
            Dim _Day As Integer = 0
            Dim _Hour As Integer = 0
            Dim _Minute As Integer = 0
            ' Only the date part of StartDate is used; the time of day is replaced with the values
            ' passed through TimeSplitter along with StartTime.
            Dim _nowdate As DateTime = Date.Parse(StartDate)

            _Year = _nowdate.Year
            _Month = _nowdate.Month
            _Day = _nowdate.Day
            TimeSplitter(StartTime, _Hour, _Minute)

            _nowdate = New DateTime(_Year, _Month, _Day, _Hour, _Minute, 0)

            StartRunDateTime = _nowdate.ToString

            ' The same string goes to the field and to the ByRef argument, so a caller can read it
            ' either way.
            _StartRunDateTime = _nowdate.ToString

        Catch ex As Exception
            ' A StartDate that fails to parse ends up here, and StartRunDateTime keeps its
            ' previous value.
            glog.LogEntry(gError, "CalculateStartTimeRun:" + ex.Message, gMyName, False)
        End Try
    End Sub

    Public Function CalculateStopTimeRun() As DateTime

        Try


            If RunTaskEvery = RunTaskEvery.NoRecurringSchedule Then
                ' Exit Try jumps past End Try to Return Nothing, which for DateTime is its default
                ' value, midnight of 1 January year 1.
                Exit Try
            End If

            If StopTime = "" Then
                Exit Try
            End If

            Dim _Year As Integer = 0
            Dim _Month As Integer = 0
            Dim _Day As Integer = 0
            Dim _Hour As Integer = 0
            Dim _Minute As Integer = 0
            ' The stop moment is always today's date with the StopTime clock values, so it never
            ' moves to another day.
            Dim _nowdate As DateTime = DateTime.Now

            _Year = _nowdate.Year
            _Month = _nowdate.Month
            _Day = _nowdate.Day
            TimeSplitter(StopTime, _Hour, _Minute)

            _nowdate = New DateTime(_Year, _Month, _Day, _Hour, _Minute, 0)

            Return _nowdate

        Catch ex As Exception
            glog.LogEntry(gError, "CalculateStopTimeRun:" + ex.Message, gMyName, False)
        End Try

        Return Nothing

    End Function

    Public Function KnowIfRunThisDayOftheWeek(_dayOfWeek As String) As Boolean

        Try
            ' With WeeklyRun set, every day matches and DaysOfTheWeek is never read.
            If WeeklyRun Then
                Return True
            End If

            For Each Day As DaysOfTheWeek In DaysOfTheWeek

                ' The callers pass DayOfWeek.ToString, so a day matches only when the description
                ' looked up for that code equals that name exactly. An empty list matches no day.
                If gEnum.GetQBEnumByEnumType(EnumType.DaysOfTheWeek).GetEnumDescriptionByCode(Day) = _dayOfWeek Then
                    Return True
                End If

            Next

            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "KnowIfRunThisDayOftheWeek:" + ex.Message, gMyName, False)
            Return False
        End Try

    End Function

    Public Sub SetTables(_tables As List(Of String))
        Tables = New List(Of String)()
        ' The caller's list object itself is stored, so later changes made through either
        ' reference show in both.
        Me.Tables = _tables
    End Sub

End Class
