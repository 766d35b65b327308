' Holds the ordered list of configured tasks and copies it to and from the Tasks section of an XML
' config file whose path the caller supplies. Callers find tasks by Name with ItemExists, reorder
' them with MoveTaskPosition, replace one by name with UpdateTask or swap in a whole list, then
' call Save. Save rewrites every Task element under /ConfigFile/Tasks, and Load rebuilds the list
' from those elements. Names act as keys: Load skips unnamed and repeated names, and the update
' methods match on them. Scheduling elements are written only for tasks with a recurring schedule,
' list values are stored as dot-terminated strings, and errors are logged through glog and
' swallowed in every method except ItemExists and UpdateTasksList.
Imports System.Xml

Public Class Tasks
    ''' <summary>
    ''' The order of this list is the order Save writes and Load restores, and the order
    ''' MoveTaskPosition changes.
    ''' </summary>
    Public tasks As List(Of Task)
    Sub New()
        tasks = New List(Of Task)
    End Sub
    ''' <summary>
    ''' Copies definition and schedule fields from oldObj onto an existing newObj, then resets run
    ''' history: TablesNotRun becomes empty, LastRunStatus gets the never-run text and
    ''' LastRunDateTime is cleared, while RunCompleted is still copied. newObj must already be an
    ''' object; if it is Nothing, the first assignment throws and the error is only logged.
    ''' </summary>
    Public Sub Clone(ByRef newObj As Task, ByVal oldObj As Task)
        Try
            newObj.Name = oldObj.Name
            newObj.CompanyFilePath = oldObj.CompanyFilePath
            newObj.DatabaseName = oldObj.DatabaseName
            newObj.Operation = oldObj.Operation
            newObj.Tables = oldObj.Tables
            newObj.AmountRecordsPerQuery = oldObj.AmountRecordsPerQuery
            newObj.DateMacro = oldObj.DateMacro
            newObj.FromDate = oldObj.FromDate
            newObj.ToDate = oldObj.ToDate
            newObj.AppendData = oldObj.AppendData
            newObj.FilterSet = oldObj.FilterSet
            newObj.SupportSubTablesPopulate = oldObj.SupportSubTablesPopulate

            newObj.StartDate = oldObj.StartDate
            newObj.StartTime = oldObj.StartTime
            newObj.StopTime = oldObj.StopTime
            newObj.RunTaskEvery = oldObj.RunTaskEvery
            newObj.RepeatRecur = oldObj.RepeatRecur
            newObj.BeginTheTaskOn = oldObj.BeginTheTaskOn
            newObj.WeeklyRun = oldObj.WeeklyRun
            newObj.DaysOfTheWeek = oldObj.DaysOfTheWeek
            newObj.NextRunDateTime = oldObj.NextRunDateTime
            newObj.StartRunDateTime = oldObj.StartRunDateTime
            ' A new list is created here, so the copy does not share the source task's list of
            ' unrun tables.
            newObj.TablesNotRun = New List(Of String)
            newObj.RunCompleted = oldObj.RunCompleted
            newObj.LastRunStatus = "it has't run yet"
            newObj.LastRunDateTime = ""
        Catch ex As Exception
            glog.LogEntry(gError, "CloneTask:" & ex.Message, gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first task whose Name equals the argument, or Nothing when none does. Load
    ''' relies on this to detect repeated names, and because there is no handler here, an exception
    ''' reaches the caller.
    ''' </summary>
    Public Function ItemExists(ByVal _name As String) As Task
        For Each item In tasks
            If item.Name = _name Then
                Return item
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Moves a task to a zero-based index. The range check uses the count taken before removal, so
    ''' the last index is still valid after Remove: with A, B, C, moving A to 2 leaves B, C and then
    ''' inserts A at the end, giving B, C, A. An unknown name or an out-of-range index does nothing.
    ''' </summary>
    Public Sub MoveTaskPosition(ByVal _TaskName As String, ByVal _ToPosition As Integer)
        Try
            Dim Task As New Task
            Task = ItemExists(_TaskName)
            If Task Is Nothing OrElse _ToPosition < 0 OrElse _ToPosition >= tasks.Count Then Exit Sub
            tasks.Remove(Task)
            tasks.Insert(_ToPosition, Task)
        Catch ex As Exception
            glog.LogEntry(gError, "MoveTaskPosition:" & ex.Message, gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same replace-by-name rule as the status list. Order is kept, every task with a
    ''' matching name is replaced, and a task whose name is absent is not added.
    ''' </summary>
    Public Sub UpdateTask(ByVal _task As Task)
        Try

            Dim _tasks As New List(Of Task)
            For Each item In tasks
                If item.Name <> _task.Name Then
                    _tasks.Add(item)
                Else
                    _tasks.Add(_task)
                End If
            Next
            tasks = _tasks
        Catch ex As Exception
            glog.LogEntry(gError, "UpdateTask:" & ex.Message, gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Adopts the caller's list itself rather than copying it, so later changes made through either
    ''' reference affect both.
    ''' </summary>
    Public Sub UpdateTasksList(ByVal _NewList As List(Of Task))
        tasks = New List(Of Task)
        tasks = _NewList
    End Sub
    ''' <summary>
    ''' Changes the path in place on every task whose path matches exactly, so other holders of the
    ''' same Task objects see the new path. Save must still be called to write it to the file.
    ''' </summary>
    Public Sub UpdateCompanyPath(ByVal _oldCompanyPath As String, ByVal _newCompanyPath As String)
        Try
            For Each task In tasks
                If task.CompanyFilePath = _oldCompanyPath Then
                    task.CompanyFilePath = _newCompanyPath
                End If
            Next
        Catch ex As Exception
            glog.LogEntry(gError, "UpdateCompanyPath:" & ex.Message, gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes only when the file already exists, and the file must contain /ConfigFile/Tasks.
    ''' Without that node, an exception is thrown, the error is logged and nothing is saved.
    ''' </summary>
    Public Sub Save(ByVal configFilePath As String)
        Try
            Dim configDoc As XmlDocument
            configDoc = New XmlDocument
            If IO.File.Exists(configFilePath) Then
                configDoc.Load(configFilePath)
                Dim tasksNode As XmlNode = configDoc.DocumentElement _
                            .SelectSingleNode("/ConfigFile/Tasks")
                ' Existing Task elements are removed first, so the file holds exactly the
                ' tasks in the current list.
                Dim oldTaskNodes As XmlNodeList = tasksNode.SelectNodes("Task")
                For i As Integer = oldTaskNodes.Count - 1 To 0 Step -1
                    tasksNode.RemoveChild(oldTaskNodes(i))
                Next
                For Each item In tasks
                    Dim newNode As XmlElement
                    newNode = configDoc.CreateElement("Task")
                    Dim name As XmlElement
                    name = configDoc.CreateElement("Name")
                    name.InnerText = item.Name
                    Dim companyFile As XmlElement
                    companyFile = configDoc.CreateElement("CompanyFile")
                    companyFile.InnerText = item.CompanyFilePath
                    Dim databaseName As XmlElement
                    databaseName = configDoc.CreateElement("DatabaseName")
                    databaseName.InnerText = item.DatabaseName
                    Dim operation As XmlElement
                    operation = configDoc.CreateElement("Operation")
                    operation.InnerText = item.Operation
                    Dim amountRecordsPerQuery As XmlElement
                    amountRecordsPerQuery = configDoc.CreateElement("AmountRecordsPerQuery")
                    ' Numeric, Boolean and enum fields rely on VB's implicit conversion to text,
                    ' and Load converts them back the same way. A hand-edited value that cannot
                    ' convert therefore throws there and ends that load.
                    amountRecordsPerQuery.InnerText = item.AmountRecordsPerQuery


                    Dim dateMacro As XmlElement
                    dateMacro = configDoc.CreateElement("DateMacro")
                    dateMacro.InnerText = item.DateMacro
                    Dim fromDate As XmlElement
                    fromDate = configDoc.CreateElement("FromDate")
                    fromDate.InnerText = item.FromDate
                    Dim toDate As XmlElement
                    toDate = configDoc.CreateElement("ToDate")
                    toDate.InnerText = item.ToDate
                    Dim appendData As XmlElement
                    appendData = configDoc.CreateElement("AppendData")
                    appendData.InnerText = item.AppendData
                    Dim supportSubTables As XmlElement
                    supportSubTables = configDoc.CreateElement("SupportSubTablesPopulate")
                    supportSubTables.InnerText = item.SupportSubTablesPopulate
                    Dim filterSet As XmlElement
                    filterSet = configDoc.CreateElement("FilterSet")
                    filterSet.InnerText = item.FilterSet

                    ' These stay unassigned for tasks without a recurring schedule; the append
                    ' step below repeats the same check, so they are only used once they have been
                    ' created.
                    Dim startDate, startTime, stopTime, runTaskEvery, repeatRecur, beginTheTaskOn,
                    weeklyRun, daysOfTheWeek, nextRunDateTime, startRunDateTime As XmlElement
                    ' A task with NoRecurringSchedule gets no scheduling elements, so after Load
                    ' its scheduling fields keep whatever a new Task starts with.
                    If item.RunTaskEvery <> Enumerations.RunTaskEvery.NoRecurringSchedule Then
                        startDate = configDoc.CreateElement("StartDate")
                        startDate.InnerText = item.StartDate
                        startTime = configDoc.CreateElement("StartTime")
                        startTime.InnerText = item.StartTime
                        stopTime = configDoc.CreateElement("StopTime")
                        stopTime.InnerText = item.StopTime
                        runTaskEvery = configDoc.CreateElement("RunTaskEvery")
                        runTaskEvery.InnerText = item.RunTaskEvery
                        repeatRecur = configDoc.CreateElement("RepeatRecur")
                        repeatRecur.InnerText = item.RepeatRecur
                        beginTheTaskOn = configDoc.CreateElement("BeginTheTaskOn")
                        beginTheTaskOn.InnerText = item.BeginTheTaskOn
                        weeklyRun = configDoc.CreateElement("WeeklyRun")
                        weeklyRun.InnerText = item.WeeklyRun
                        nextRunDateTime = configDoc.CreateElement("NextRunDateTime")
                        nextRunDateTime.InnerText = item.NextRunDateTime
                        startRunDateTime = configDoc.CreateElement("StartRunDateTime")
                        startRunDateTime.InnerText = item.StartRunDateTime
                        Dim strDays As String = ""
                        ' Writes each day value followed by a dot; Load splits on the dot and
                        ' drops the empty pieces.
                        For Each day As Enumerations.DaysOfTheWeek In item.DaysOfTheWeek
                            strDays &= day & "."
                        Next
                        daysOfTheWeek = configDoc.CreateElement("DaysOfTheWeek")
                        daysOfTheWeek.InnerText = strDays
                    End If


                    Dim strTables As String = ""
                    For Each table In item.Tables
                        ' Tables are written like Customer.Invoice.; Load splits them on the dot,
                        ' drops empty pieces and removes repeats.
                        strTables &= table & "."
                    Next
                    Dim tables As XmlElement
                    tables = configDoc.CreateElement("Tables")
                    tables.InnerText = strTables
                    Dim strTablesNotRun As String = ""
                    For Each table In item.TablesNotRun
                        strTablesNotRun &= table & "."
                    Next
                    Dim tablesNotRun As XmlElement
                    tablesNotRun = configDoc.CreateElement("TablesNotRun")
                    tablesNotRun.InnerText = strTablesNotRun
                    Dim runCompleted As XmlElement
                    runCompleted = configDoc.CreateElement("RunCompleted")
                    runCompleted.InnerText = item.RunCompleted
                    Dim lastRunStatus As XmlElement
                    lastRunStatus = configDoc.CreateElement("LastRunStatus")
                    lastRunStatus.InnerText = item.LastRunStatus
                    Dim lastRunDateTime As XmlElement
                    lastRunDateTime = configDoc.CreateElement("LastRunDateTime")
                    lastRunDateTime.InnerText = item.LastRunDateTime

                    ' Children are appended in a different order from the one they were built in.
                    ' Load finds each child by name, so their order in the file does not matter to
                    ' it.
                    newNode.AppendChild(name)
                    newNode.AppendChild(companyFile)
                    newNode.AppendChild(databaseName)
                    newNode.AppendChild(operation)
                    newNode.AppendChild(amountRecordsPerQuery)
                    newNode.AppendChild(tables)
                    newNode.AppendChild(tablesNotRun)
                    newNode.AppendChild(runCompleted)
                    newNode.AppendChild(lastRunStatus)
                    newNode.AppendChild(lastRunDateTime)
                    newNode.AppendChild(dateMacro)
                    newNode.AppendChild(fromDate)
                    newNode.AppendChild(toDate)
                    newNode.AppendChild(appendData)
                    newNode.AppendChild(supportSubTables)
                    newNode.AppendChild(filterSet)
                    If item.RunTaskEvery <> Enumerations.RunTaskEvery.NoRecurringSchedule Then
                        newNode.AppendChild(startDate)
                        newNode.AppendChild(startRunDateTime)
                        newNode.AppendChild(nextRunDateTime)
                        newNode.AppendChild(startTime)
                        newNode.AppendChild(runTaskEvery)
                        newNode.AppendChild(stopTime)
                        ' Appending a node that is already a child moves it rather than copying
                        ' it, so RunTaskEvery appears once, after StopTime.
                        newNode.AppendChild(runTaskEvery)
                        newNode.AppendChild(repeatRecur)
                        newNode.AppendChild(beginTheTaskOn)
                        newNode.AppendChild(weeklyRun)
                        newNode.AppendChild(daysOfTheWeek)

                    End If
                    tasksNode.AppendChild(newNode)
                Next
                ' The whole loaded document is written back, so any other sections of the config
                ' file stay as they were.
                configDoc.Save(configFilePath)
                configDoc.Clone()
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Save:" & ex.Message, gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the list with the tasks read from configFilePath and sets _DuplicateRecords to True
    ''' when a name repeats. It never sets the flag back to False, so a caller that needs a fresh
    ''' answer must pass False. A missing file leaves both the list and the flag untouched.
    ''' </summary>
    Public Sub Load(ByVal configFilePath As String, Optional ByRef _DuplicateRecords As Boolean = False)
        Try
            If IO.File.Exists(configFilePath) Then
                Dim configDoc As XmlDocument
                configDoc = New XmlDocument
                configDoc.Load(configFilePath)
                Dim nodeList As XmlNodeList
                nodeList = configDoc.DocumentElement.SelectNodes("/ConfigFile/Tasks/Task")
                ' The list is reset before the loop because the duplicate check calls ItemExists
                ' against the tasks loaded so far. A conversion error midway leaves those earlier
                ' tasks in place.
                tasks = New List(Of Task)
                For Each node As XmlNode In nodeList
                    Dim item As New Task
                    If Not node.SelectSingleNode("Name") Is Nothing Then item.Name = node.SelectSingleNode("Name").InnerText Else Continue For
                    If item.Name = "" Then Continue For
                    ' The first task with a given name is kept; later tasks with the same name are
                    ' dropped and only flagged.
                    If Not IsNothing(ItemExists(item.Name)) Then _DuplicateRecords = True : Continue For
                    If Not node.SelectSingleNode("CompanyFile") Is Nothing Then item.CompanyFilePath = node.SelectSingleNode("CompanyFile").InnerText
                    If Not node.SelectSingleNode("DatabaseName") Is Nothing Then item.DatabaseName = node.SelectSingleNode("DatabaseName").InnerText
                    If Not node.SelectSingleNode("Operation") Is Nothing Then item.Operation = node.SelectSingleNode("Operation").InnerText
                    If Not node.SelectSingleNode("AmountRecordsPerQuery") Is Nothing Then item.AmountRecordsPerQuery = node.SelectSingleNode("AmountRecordsPerQuery").InnerText
                    If Not node.SelectSingleNode("DateMacro") Is Nothing Then item.DateMacro = node.SelectSingleNode("DateMacro").InnerText
                    If Not node.SelectSingleNode("FromDate") Is Nothing Then item.FromDate = node.SelectSingleNode("FromDate").InnerText
                    If Not node.SelectSingleNode("ToDate") Is Nothing Then item.ToDate = node.SelectSingleNode("ToDate").InnerText
                    If Not node.SelectSingleNode("AppendData") Is Nothing Then item.AppendData = node.SelectSingleNode("AppendData").InnerText
                    If Not node.SelectSingleNode("SupportSubTablesPopulate") Is Nothing Then item.SupportSubTablesPopulate = node.SelectSingleNode("SupportSubTablesPopulate").InnerText
                    If Not node.SelectSingleNode("FilterSet") Is Nothing Then item.FilterSet = node.SelectSingleNode("FilterSet").InnerText

                    ' Scheduling elements are read whenever they are present, without checking
                    ' RunTaskEvery first.
                    If Not node.SelectSingleNode("StartDate") Is Nothing Then item.StartDate = node.SelectSingleNode("StartDate").InnerText
                    If Not node.SelectSingleNode("NextRunDateTime") Is Nothing Then item.NextRunDateTime = node.SelectSingleNode("NextRunDateTime").InnerText
                    If Not node.SelectSingleNode("StartRunDateTime") Is Nothing Then item.StartRunDateTime = node.SelectSingleNode("StartRunDateTime").InnerText
                    If Not node.SelectSingleNode("StartTime") Is Nothing Then item.StartTime = node.SelectSingleNode("StartTime").InnerText
                    If Not node.SelectSingleNode("StopTime") Is Nothing Then item.StopTime = node.SelectSingleNode("StopTime").InnerText
                    If Not node.SelectSingleNode("RunTaskEvery") Is Nothing Then item.RunTaskEvery = node.SelectSingleNode("RunTaskEvery").InnerText
                    If Not node.SelectSingleNode("RepeatRecur") Is Nothing Then item.RepeatRecur = node.SelectSingleNode("RepeatRecur").InnerText
                    If Not node.SelectSingleNode("BeginTheTaskOn") Is Nothing Then item.BeginTheTaskOn = node.SelectSingleNode("BeginTheTaskOn").InnerText

                    If Not node.SelectSingleNode("WeeklyRun") Is Nothing Then item.WeeklyRun = node.SelectSingleNode("WeeklyRun").InnerText

                    If Not node.SelectSingleNode("DaysOfTheWeek") Is Nothing Then
                        Dim strDays As String = node.SelectSingleNode("DaysOfTheWeek").InnerText
                        Dim tmpDays() As String = Split(strDays, ".")
                        Dim days As New List(Of Enumerations.DaysOfTheWeek)
                        ' Each non-empty piece is converted implicitly to DaysOfTheWeek. A piece
                        ' that cannot convert throws, which ends the load after logging.
                        For Each day As String In tmpDays
                            If day <> "" Then days.Add(day)
                        Next
                        item.DaysOfTheWeek = days
                    End If
                    If Not node.SelectSingleNode("RunCompleted") Is Nothing Then item.RunCompleted = node.SelectSingleNode("RunCompleted").InnerText
                    If Not node.SelectSingleNode("LastRunDateTime") Is Nothing Then item.LastRunDateTime = node.SelectSingleNode("LastRunDateTime").InnerText
                    If Not node.SelectSingleNode("LastRunStatus") Is Nothing Then item.LastRunStatus = node.SelectSingleNode("LastRunStatus").InnerText
                    If Not node.SelectSingleNode("Tables") Is Nothing Then
                        Dim strTables As String = node.SelectSingleNode("Tables").InnerText
                        Dim tempTables() As String = Split(strTables, ".")
                        Dim tables As New List(Of String)
                        ' Repeated names are dropped, so A.B.A. gives A and B.
                        For Each table In tempTables
                            If table <> "" Then
                                If Not tables.Contains(table) Then
                                    tables.Add(table)
                                End If
                            End If
                        Next
                        item.Tables = tables
                    End If
                    If Not node.SelectSingleNode("TablesNotRun") Is Nothing Then
                        Dim strTablesNotRun As String = node.SelectSingleNode("TablesNotRun").InnerText
                        Dim tempTablesNotRun() As String = Split(strTablesNotRun, ".")
                        Dim tables As New List(Of String)
                        For Each table In tempTablesNotRun
                            If table <> "" And table <> "." Then
                                If Not tables.Contains(table) Then
                                    tables.Add(table)
                                End If
                            End If
                        Next
                        item.TablesNotRun = tables
                    Else
                        ' A missing element still gives an empty list, so callers can loop over
                        ' TablesNotRun without checking for Nothing.
                        item.TablesNotRun = New List(Of String)
                    End If
                    tasks.Add(item)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Load:" & ex.Message, gMyName)
        End Try
    End Sub
End Class
