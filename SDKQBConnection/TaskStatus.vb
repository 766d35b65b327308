' Keeps per-task run records (last run, status, next run, completion flag and tables left unrun)
' in memory and saves them to LSTaskStatuses.xml under appDataPath. TaskStatus is a plain record.
' Its constructor supplies the defaults that Load keeps for any element missing from the file.
' TaskStatuses holds the list: callers find records by name with ItemExists, replace them with
' UpdateTaskStatuses, then call Save to rewrite the whole file, and Load rebuilds the list from
' that file. TablesNotRun is stored as one dot-terminated string, joined in Save and split in
' Load, and every failure is logged through glog and swallowed, so callers never get an exception.
Imports System.Xml
Public Class TaskStatus
    Public TaskName As String
    Public LastRun As String
    Public LastRunStatus As String
    Public NextRun As String
    Public RunCompleted As Boolean
    ''' <summary>
    ''' Save writes each table name here followed by a dot, so a name that itself contains a dot
    ''' comes back from Load as several entries.
    ''' </summary>
    Public TablesNotRun As List(Of String)
    Public Sub New()
        LastRun = ""
        ' This default text is kept when a stored record has no LastRunStatus element.
        LastRunStatus = "it has't run yet"
        NextRun = ""
        RunCompleted = False
        TablesNotRun = New List(Of String)
    End Sub
    ''' <summary>
    ''' Stores the caller's list itself rather than a copy, so later changes the caller makes to
    ''' that list show here too.
    ''' </summary>
    Public Sub SetTablesNotRun(ByVal _tables As List(Of String))
        TablesNotRun = _tables
    End Sub
End Class
''' <summary>
''' Holds the run statuses and keeps them in LSTaskStatuses.xml beside the config file (appDataPath,
''' the company app name and the app name).
''' </summary>
Public Class TaskStatuses
    ''' <summary>
    ''' Records in file order after Load; names act as keys, and lookups return the first match when
    ''' a name repeats.
    ''' </summary>
    Public taskStatus As List(Of TaskStatus)
    Sub New()
        taskStatus = New List(Of TaskStatus)
    End Sub
    ''' <summary>
    ''' Returns the first record whose TaskName equals the argument. It returns Nothing when none
    ''' matches or when the scan throws, and the error is logged rather than raised.
    ''' </summary>
    Public Function ItemExists(ByVal _taskName As String) As TaskStatus
        Try
            For Each _task In taskStatus
                If _task.TaskName = _taskName Then
                    Return _task
                End If
            Next
            Return Nothing
        Catch ex As Exception
            glog.LogEntry(gError, "ItemExists:" & ex.Message, gMyName)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds a fresh list in the same order and swaps in the given record wherever the name
    ''' matches. A record whose name is not already present is not added, so new tasks must be put
    ''' into taskStatus directly.
    ''' </summary>
    Public Sub UpdateTaskStatuses(ByVal _taskStatus As TaskStatus)
        Try
            Dim _taskStatuses As New List(Of TaskStatus)
            For Each item In taskStatus
                If item.TaskName = _taskStatus.TaskName Then
                    _taskStatuses.Add(_taskStatus)
                Else
                    _taskStatuses.Add(item)
                End If
            Next
            ' The new list is assigned only after the loop finishes, so an exception inside the
            ' loop leaves the old list in place.
            taskStatus = _taskStatuses
        Catch ex As Exception
            glog.LogEntry(gError, "UpdateTaskStatuses:" & ex.Message, gMyName)
        End Try
    End Sub
    Public Sub Save()
        Try
            Dim statusesPath As String = appDataPath & "\" & gCompanyAppName & "\" & gAppName & "\LSTaskStatuses.xml"
            Dim settings As New Xml.XmlWriterSettings
            settings.Indent = True
            ' The folder is created on first save so that XmlWriter.Create does not fail on a
            ' missing directory.
            If Not IO.Directory.Exists(appDataPath & "\" & gCompanyAppName & "\" & gAppName) Then IO.Directory.CreateDirectory(appDataPath & "\" & gCompanyAppName & "\" & gAppName)
            ' The file is rebuilt from scratch on every save, so it holds exactly the current list
            ' and nothing left over from earlier saves.
            If IO.File.Exists(statusesPath) Then
                IO.File.Delete(statusesPath)
            End If
            ' Writes only the empty LSTaskStatuses/TaskStatuses skeleton. Close must run before
            ' the XmlDocument load below, so that the file is complete and no longer held by the
            ' writer.
            Dim writer As XmlWriter = XmlWriter.Create(statusesPath, settings)
            writer.WriteStartDocument()
            writer.WriteStartElement("LSTaskStatuses")
            writer.WriteStartElement("TaskStatuses")
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Close()
            Dim configDoc As XmlDocument
            configDoc = New XmlDocument
            If IO.File.Exists(statusesPath) Then
                configDoc.Load(statusesPath)
                ' Records are appended under this node, so the skeleton written above must create
                ' exactly this path.
                Dim tasksNode As XmlNode = configDoc.DocumentElement _
                            .SelectSingleNode("/LSTaskStatuses/TaskStatuses")
                For Each item In taskStatus
                    Dim newNode As XmlElement
                    newNode = configDoc.CreateElement("TaskStatus")
                    Dim name As XmlElement
                    name = configDoc.CreateElement("TaskName")
                    name.InnerText = item.TaskName
                    Dim lastRun As XmlElement
                    lastRun = configDoc.CreateElement("LastRun")
                    lastRun.InnerText = item.LastRun
                    Dim lastRunStatus As XmlElement
                    lastRunStatus = configDoc.CreateElement("LastRunStatus")
                    lastRunStatus.InnerText = item.LastRunStatus
                    Dim nextRun As XmlElement
                    nextRun = configDoc.CreateElement("NextRun")
                    nextRun.InnerText = item.NextRun
                    Dim runCompleted As XmlElement
                    runCompleted = configDoc.CreateElement("RunCompleted")
                    ' The Boolean becomes the text True or False, which Load converts back by
                    ' implicit conversion.
                    runCompleted.InnerText = item.RunCompleted
                    Dim strTablesNotRun As String = ""
                    ' Each name is followed by a dot: Customer and Invoice give Customer.Invoice.,
                    ' and an empty list gives an empty element.
                    For Each table In item.TablesNotRun
                        strTablesNotRun &= table & "."
                    Next
                    Dim tablesNotRun As XmlElement
                    tablesNotRun = configDoc.CreateElement("TablesNotRun")
                    tablesNotRun.InnerText = strTablesNotRun

                    newNode.AppendChild(name)
                    newNode.AppendChild(lastRun)
                    newNode.AppendChild(lastRunStatus)
                    newNode.AppendChild(nextRun)
                    newNode.AppendChild(runCompleted)
                    newNode.AppendChild(tablesNotRun)
                    tasksNode.AppendChild(newNode)
                Next
                configDoc.Save(statusesPath)
                configDoc.Clone()
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Save:" & ex.Message, gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Leaves the list untouched when the file does not exist. Otherwise the list is replaced, even
    ''' when the file holds no records.
    ''' </summary>
    Public Sub Load()
        Try
            Dim statusesPath As String = appDataPath & "\" & gCompanyAppName & "\" & gAppName & "\LSTaskStatuses.xml"
            If IO.File.Exists(statusesPath) Then
                Dim configDoc As XmlDocument
                configDoc = New XmlDocument
                configDoc.Load(statusesPath)
                Dim nodeList As XmlNodeList
                nodeList = configDoc.DocumentElement.SelectNodes("/LSTaskStatuses/TaskStatuses/TaskStatus")
                ' The list is cleared before parsing, so a failure midway leaves only the records
                ' read so far, for example when RunCompleted holds text that is not a Boolean.
                taskStatus = New List(Of TaskStatus)
                For Each node As XmlNode In nodeList
                    Dim item As New TaskStatus
                    If Not node.SelectSingleNode("TaskName") Is Nothing Then item.TaskName = node.SelectSingleNode("TaskName").InnerText
                    ' A record with a missing or empty TaskName is skipped, since VB treats an
                    ' unset string as equal to an empty one here.
                    If item.TaskName = "" Then Continue For
                    If Not node.SelectSingleNode("LastRun") Is Nothing Then item.LastRun = node.SelectSingleNode("LastRun").InnerText
                    If Not node.SelectSingleNode("LastRunStatus") Is Nothing Then item.LastRunStatus = node.SelectSingleNode("LastRunStatus").InnerText
                    If Not node.SelectSingleNode("NextRun") Is Nothing Then item.NextRun = node.SelectSingleNode("NextRun").InnerText
                    If Not node.SelectSingleNode("RunCompleted") Is Nothing Then item.RunCompleted = node.SelectSingleNode("RunCompleted").InnerText
                    If Not node.SelectSingleNode("TablesNotRun") Is Nothing Then
                        Dim strTablesNotRun As String = node.SelectSingleNode("TablesNotRun").InnerText
                        ' Customer.Invoice. splits into Customer, Invoice and an empty piece, and
                        ' the empty piece is dropped below.
                        Dim tempTablesNotRun() As String = Split(strTablesNotRun, ".")
                        Dim tables As New List(Of String)
                        For Each table In tempTablesNotRun
                            If table <> "" And table <> "." Then
                                tables.Add(table)
                            End If
                        Next
                        item.TablesNotRun = tables
                    Else
                        item.TablesNotRun = New List(Of String)
                    End If
                    taskStatus.Add(item)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Load:" & ex.Message, gMyName)
        End Try
    End Sub
End Class
