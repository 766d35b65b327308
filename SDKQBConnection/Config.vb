' Keeps the application's configuration in one XML file: a root ConfigFile element with Settings,
' CompanyFiles, Databases and Tasks sections. Config.Save first rewrites the file as a skeleton of
' those four empty sections. It then hands the same path to each section saver, which reopens the
' file, appends its own children and saves it again. Config.Load reads the same file one section
' at a time. Every method catches its own exceptions, logs them through glog and returns normally,
' so callers are never told that a step failed.
Imports System.IO
Imports Enumerations
Imports System.Xml

''' <summary>
''' A single company entry: a display name and a path. Both start as empty strings and keep that
''' value when Load finds no matching child element.
''' </summary>
Public Class CompanyFile
    Public CompanyName As String = ""
    Public CompanyPath As String = ""
End Class

Public Class CompanyFiles

    ''' <summary>
    ''' Load replaces this list with a new instance rather than clearing it, so a reference a caller
    ''' kept to the old list no longer sees the loaded entries.
    ''' </summary>
    Public companyFiles As List(Of CompanyFile) = New List(Of CompanyFile)

    ''' <summary>
    ''' Scans the list in order and returns the first entry whose path equals the argument. If
    ''' several entries share a path, the earlier one wins. Returns Nothing both when no entry
    ''' matches and when an exception is caught, so callers cannot tell the two cases apart.
    ''' </summary>
    Public Function ItemExistsByCompanyPath(_companyPath As String) As CompanyFile
        Try
            For Each companyFile In companyFiles
                If (companyFile.CompanyPath = _companyPath) Then
                    Return companyFile
                End If
            Next

            Return Nothing
        Catch ex As Exception
            glog.LogEntry(gError, "ItemExistsByCompanyPath:" & ex.Message, gMyName, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same linear search as ItemExistsByCompanyPath, matching on CompanyName instead. Returns the
    ''' first match in list order, or Nothing if there is no match or an exception occurs.
    ''' </summary>
    Public Function CompanyFileByName(_companyName As String) As CompanyFile
        Try
            For Each companyFile In companyFiles
                If (companyFile.CompanyName = _companyName) Then
                    Return companyFile
                End If
            Next

            Return Nothing

        Catch ex As Exception
            glog.LogEntry(gError, "CompanyFileByName:" & ex.Message, gMyName, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends one CompanyFile element per list entry under the existing /ConfigFile/CompanyFiles
    ''' node, and leaves any children already there in place. Config.Save relies on this by
    ''' rebuilding the file with an empty section before calling it. If the file does not exist,
    ''' nothing is written. If the section is absent, root is Nothing, AppendChild throws, and the
    ''' error is logged without saving the file.
    ''' </summary>
    Public Sub Save(configFilePath As String)
        Try
            Dim doc As New XmlDocument
            If File.Exists(configFilePath) Then
                doc.Load(configFilePath)
                ' Get the list of company files
                Dim root As XmlNode = doc.DocumentElement.SelectSingleNode("/ConfigFile/CompanyFiles")

                For Each companyFile In companyFiles
                    ' Each entry becomes CompanyFile > CompanyName, CompanyPath. Load reads back
                    ' exactly these element names, so renaming one here breaks the round trip.
                    Dim xeCompanyFile As XmlElement = doc.CreateElement("CompanyFile")
                    Dim xeCompanyName As XmlElement = doc.CreateElement("CompanyName")
                    xeCompanyName.InnerText = companyFile.CompanyName
                    Dim xeCompanyPath As XmlElement = doc.CreateElement("CompanyPath")
                    xeCompanyPath.InnerText = companyFile.CompanyPath

                    xeCompanyFile.AppendChild(xeCompanyName)
                    xeCompanyFile.AppendChild(xeCompanyPath)

                    root.AppendChild(xeCompanyFile)
                Next

                ' Writes the whole document back over the same file, so every other section read
                ' by doc.Load is preserved unchanged.
                doc.Save(configFilePath)
                doc.Clone()
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Save:" & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from every /ConfigFile/CompanyFiles/CompanyFile element, in document
    ''' order. When the file does not exist, the current list is left as it is. Duplicate entries in
    ''' the XML are all added.
    ''' </summary>
    Public Sub Load(configFilePath As String, Optional ByRef _DuplicateRecords As Boolean = False)
        Try
            If File.Exists(configFilePath) Then
                Dim doc As New XmlDocument
                doc.Load(configFilePath)
                Dim companyFile As XmlNode
                ' The absolute XPath ignores the context node and always searches from the
                ' document root.
                Dim root As XmlNodeList = doc.DocumentElement.SelectNodes("/ConfigFile/CompanyFiles/CompanyFile")
                Dim xCompanyFile As CompanyFile

                ' The list is swapped before parsing begins, so an exception partway through
                ' leaves only the entries read up to that point.
                companyFiles = New List(Of CompanyFile)
                'Fill the CompanyFiles list
                For Each companyFile In root
                    xCompanyFile = New CompanyFile
                    ' A missing CompanyName or CompanyPath child is tolerated and leaves the field
                    ' empty instead of throwing.
                    If Not companyFile.SelectSingleNode("CompanyName") Is Nothing Then
                        xCompanyFile.CompanyName = companyFile.SelectSingleNode("CompanyName").InnerText
                    End If
                    If Not companyFile.SelectSingleNode("CompanyPath") Is Nothing Then
                        xCompanyFile.CompanyPath = companyFile.SelectSingleNode("CompanyPath").InnerText
                    End If

                    companyFiles.Add(xCompanyFile)
                Next
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Load:" & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes only the first entry whose name matches. Later duplicates stay, and if nothing
    ''' matches the list is unchanged.
    ''' </summary>
    Public Sub Remove(_companyName As String)
        Try
            For Each companyFile In companyFiles
                If (companyFile.CompanyName = _companyName) Then
                    companyFiles.Remove(companyFile)
                    ' Leaving the loop right after Remove is required. Continuing the For Each
                    ' over a list that has just changed would make the next step of the enumerator
                    ' throw InvalidOperationException.
                    Exit For
                End If
            Next

        Catch ex As Exception
            glog.LogEntry(gError, "Remove:" & ex.Message, gMyName, False)
        End Try
    End Sub

End Class


''' <summary>
''' Holds the in-memory configuration: the three section collections plus the individual settings
''' fields. It coordinates writing them to, and reading them from, one XML file.
''' </summary>
Public Class Config

    Public companyFiles As CompanyFiles = New CompanyFiles
    Public tasks As Tasks = New Tasks
    Public databases As Databases = New Databases

    ' Application SETTINGS
    Public SortRecordsBySeqNum As Boolean = True
    ''' <summary>
    ''' The field initializers act as defaults. LoadSettings overwrites a field only when its
    ''' element exists in the file, so older files missing newer settings keep these values.
    ''' </summary>
    Public CreateTablesFromScratch As Boolean = True
    Public PrintCustomFieldName As Boolean = True
    Public KillQuickBooksBeforeRunTask As Boolean = False
    Public CreateSDKCoreLogFileOnEachTaskRun As Boolean = True
    Public PopulateMultiThreading As Boolean = True
    Public WelcomeWindows As Boolean = True
    Public DoNotCheckForUpdate As Boolean = True
    Public SupportUserDataField As Boolean = False
    Public SaveXmlRsRefreshTask As Boolean = False
    Public SaveXmlRsUpdateTask As Boolean = False
    Public SaveXmlRsQuickBooksReport As Boolean = False
    Public SaveXmlRsPopulateTask As Boolean = False
    ''' <summary>
    ''' The only numeric setting. SaveSettings writes it as text, e.g. 100 becomes "100", and
    ''' LoadSettings parses it back with CInt rather than CBool.
    ''' </summary>
    Public QuantityOfRecordsToRqPerQuery As Integer = 100
    Public AppendXmlResponseOnFile As Boolean = True
    Public SetOperationFieldToNULL As Boolean = True
    Public SetOperationFieldToResult As Boolean = False
    Public RunningOnTerminalServer As Boolean = False
    Public LSSchedulerToSystemTray As Boolean = False
    ''' <summary>
    ''' Computed once, when the object is constructed, from the module-level values. Load reads from
    ''' this field, but Save rebuilds its own path from the same module values. If this field is
    ''' reassigned, Save and Load will use different files.
    ''' </summary>
    Public configFilePath As String = Module_SDKCore.appDataPath & "\" & Module_SDKCore.gCompanyAppName & "\" & Module_SDKCore.gAppName & "\ConfigFile.xml"
    Public configFilePathFolder As String = Module_SDKCore.appDataPath & "\" & Module_SDKCore.gCompanyAppName & "\" & Module_SDKCore.gAppName

    ''' <summary>
    ''' The order matters. The skeleton must be fully written and closed before SaveSettings and the
    ''' three section savers each load, append to and re-save the same file. If any one of them
    ''' fails, the sections already written stay in the file.
    ''' </summary>
    Public Sub Save()
        Try
            Dim XMLConfigFilePath As String = appDataPath & "\" & Module_SDKCore.gCompanyAppName & "\" & gAppName & "\ConfigFile.xml"

            Dim xws As New XmlWriterSettings With {.Indent = True}

            ' Create the file directory if not exists
            If Not Directory.Exists(appDataPath & "\" & Module_SDKCore.gCompanyAppName & "\" & gAppName) Then
                Directory.CreateDirectory(appDataPath & "\" & Module_SDKCore.gCompanyAppName & "\" & gAppName)
            End If

            ' Together with XmlWriter.Create, this guarantees the skeleton starts from an empty
            ' file, so the appending savers cannot duplicate entries from a previous save.
            If File.Exists(XMLConfigFilePath) Then File.Delete(XMLConfigFilePath)

            Dim xw As XmlWriter = XmlWriter.Create(XMLConfigFilePath, xws)

            ' Each section saver looks up its own container by absolute XPath. Dropping or
            ' renaming one of these empty elements makes that saver hit a null node.
            xw.WriteStartDocument()
            '------------------------------------------------------
            ' Main document
            xw.WriteStartElement("ConfigFile")
            '<Settings>
            xw.WriteStartElement("Settings")
            xw.WriteEndElement()

            '<CompanyFiles>
            xw.WriteStartElement("CompanyFiles")
            xw.WriteEndElement()

            '<Databases>
            xw.WriteStartElement("Databases")
            xw.WriteEndElement()

            '<Tasks>
            xw.WriteStartElement("Tasks")
            xw.WriteEndElement()

            xw.WriteEndElement()
            '------------------------------------------------------
            xw.WriteEndDocument()
            ' Closing flushes the skeleton to disk and releases the file. Without it, the loads
            ' that follow could not read a complete document.
            xw.Close()

            ' Save Settings
            SaveSettings(XMLConfigFilePath)

            ' Save Company Files
            companyFiles.Save(XMLConfigFilePath)

            ' Save Databases
            databases.Save(XMLConfigFilePath)

            ' Save Tasks list
            tasks.Save(XMLConfigFilePath)

        Catch ex As Exception
            glog.LogEntry(gError, "SaveConfig:" & ex.Message, gMyName, False)
        End Try
    End Sub


    ''' <summary>
    ''' Reads settings, then company files, databases and tasks, each from configFilePath on its
    ''' own. The optional flag is passed by reference to the three section loaders, so any value
    ''' they set reaches the caller. If the file is missing, the settings fields and the company
    ''' list are left unchanged.
    ''' </summary>
    Public Sub Load(Optional ByRef _DuplicateRecords As Boolean = False)
        Try
            ' Settings
            LoadSettings(configFilePath)

            ' Company Files
            companyFiles.Load(configFilePath, _DuplicateRecords)

            ' Databases
            databases.Load(configFilePath, _DuplicateRecords)

            ' Tasks
            tasks.Load(configFilePath, _DuplicateRecords)

        Catch ex As Exception
            glog.LogEntry(gError, "LoadConfig:" & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one child element per setting and appends them all under /ConfigFile/Settings. The
    ''' order of the children does not matter, because LoadSettings finds each one by name. Like the
    ''' other savers, it writes nothing when the file is missing, and it logs a failure when the
    ''' Settings node is absent.
    ''' </summary>
    Private Sub SaveSettings(configFilePath As String)
        Try
            Dim doc As New XmlDocument

            If File.Exists(configFilePath) Then
                doc.Load(configFilePath)

                ' Get the settings element
                Dim rootSettings As XmlNode = doc.DocumentElement.SelectSingleNode("/ConfigFile/Settings")

                ' Create the setting elements
                Dim xeCreateTablesFromScratch As XmlElement = doc.CreateElement("CreateTablesFromScratch")
                ' Assigning a Boolean to InnerText uses VB's implicit conversion to the strings
                ' "True" and "False". CBool in LoadSettings accepts exactly these strings, which
                ' keeps the round trip intact.
                xeCreateTablesFromScratch.InnerText = CreateTablesFromScratch

                Dim xeSortRecordsBySeqNum As XmlElement = doc.CreateElement("SortRecordsBySeqNum")
                xeSortRecordsBySeqNum.InnerText = SortRecordsBySeqNum

                Dim xePrintCustomFieldName As XmlElement = doc.CreateElement("PrintCustomFieldName")
                xePrintCustomFieldName.InnerText = PrintCustomFieldName

                Dim xeKillQuickBooksBeforeRunTask As XmlElement = doc.CreateElement("KillQuickBooksBeforeRunTask")
                xeKillQuickBooksBeforeRunTask.InnerText = KillQuickBooksBeforeRunTask

                Dim xeCreateSDKCoreLogFileOnEachTaskRun As XmlElement = doc.CreateElement("CreateSDKCoreLogFileOnEachTaskRun")
                xeCreateSDKCoreLogFileOnEachTaskRun.InnerText = CreateSDKCoreLogFileOnEachTaskRun

                Dim xePopulateMultiThreading As XmlElement = doc.CreateElement("PopulateMultiThreading")
                xePopulateMultiThreading.InnerText = PopulateMultiThreading

                Dim xeWelcomeWindows As XmlElement = doc.CreateElement("WelcomeWindows")
                xeWelcomeWindows.InnerText = WelcomeWindows

                Dim xeDoNotCheckForUpdate As XmlElement = doc.CreateElement("DoNotCheckForUpdate")
                xeDoNotCheckForUpdate.InnerText = DoNotCheckForUpdate

                Dim xeSupportUserDataField As XmlElement = doc.CreateElement("SupportUserDataField")
                xeSupportUserDataField.InnerText = SupportUserDataField

                Dim xeSaveXmlRsRefreshTask As XmlElement = doc.CreateElement("SaveXmlRsRefreshTask")
                xeSaveXmlRsRefreshTask.InnerText = SaveXmlRsRefreshTask

                Dim xeSaveXmlRsUpdateTask As XmlElement = doc.CreateElement("SaveXmlRsUpdateTask")
                xeSaveXmlRsUpdateTask.InnerText = SaveXmlRsUpdateTask

                Dim xeSaveXmlRsQuickBooksReport As XmlElement = doc.CreateElement("SaveXmlRsQuickBooksReport")
                xeSaveXmlRsQuickBooksReport.InnerText = SaveXmlRsQuickBooksReport

                Dim xeSaveXmlRsPopulateTask As XmlElement = doc.CreateElement("SaveXmlRsPopulateTask")
                xeSaveXmlRsPopulateTask.InnerText = SaveXmlRsPopulateTask

                Dim xeQuantityOfRecordsToRqPerQuery As XmlElement = doc.CreateElement("QuantityOfRecordsToRqPerQuery")
                xeQuantityOfRecordsToRqPerQuery.InnerText = QuantityOfRecordsToRqPerQuery

                Dim xeAppendXmlResponseOnFile As XmlElement = doc.CreateElement("AppendXmlResponseOnFile")
                xeAppendXmlResponseOnFile.InnerText = AppendXmlResponseOnFile

                Dim xeSetOperationFieldToNULL As XmlElement = doc.CreateElement("SetOperationFieldToNULL")
                xeSetOperationFieldToNULL.InnerText = SetOperationFieldToNULL

                Dim xeSetOperationFieldToResult As XmlElement = doc.CreateElement("SetOperationFieldToResult")
                xeSetOperationFieldToResult.InnerText = SetOperationFieldToResult

                Dim xeRunningOnTerminalServer As XmlElement = doc.CreateElement("RunningOnTerminalServer")
                xeRunningOnTerminalServer.InnerText = RunningOnTerminalServer

                Dim xeLSSchedulerToSystemTray As XmlElement = doc.CreateElement("LSSchedulerToSystemTray")
                xeLSSchedulerToSystemTray.InnerText = LSSchedulerToSystemTray

                rootSettings.AppendChild(xeCreateTablesFromScratch)
                rootSettings.AppendChild(xeSortRecordsBySeqNum)
                rootSettings.AppendChild(xePrintCustomFieldName)
                rootSettings.AppendChild(xeKillQuickBooksBeforeRunTask)
                rootSettings.AppendChild(xeCreateSDKCoreLogFileOnEachTaskRun)
                rootSettings.AppendChild(xePopulateMultiThreading)
                rootSettings.AppendChild(xeWelcomeWindows)
                rootSettings.AppendChild(xeDoNotCheckForUpdate)
                rootSettings.AppendChild(xeSupportUserDataField)
                rootSettings.AppendChild(xeSaveXmlRsRefreshTask)
                rootSettings.AppendChild(xeSaveXmlRsUpdateTask)
                rootSettings.AppendChild(xeSaveXmlRsQuickBooksReport)
                rootSettings.AppendChild(xeSaveXmlRsPopulateTask)
                rootSettings.AppendChild(xeQuantityOfRecordsToRqPerQuery)
                rootSettings.AppendChild(xeAppendXmlResponseOnFile)
                rootSettings.AppendChild(xeSetOperationFieldToNULL)
                rootSettings.AppendChild(xeSetOperationFieldToResult)
                rootSettings.AppendChild(xeRunningOnTerminalServer)
                rootSettings.AppendChild(xeLSSchedulerToSystemTray)

                ' Saves the full document, including the other empty sections, so the later savers
                ' still find their containers.
                doc.Save(configFilePath)
                doc.Clone()
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "SaveSettings:" & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads settings from the first /ConfigFile/Settings element. If no such element exists,
    ''' Item(0) is Nothing, the first lookup throws, and all fields keep their current values.
    ''' </summary>
    Private Sub LoadSettings(configFilePath As String)
        Try
            If (File.Exists(configFilePath)) Then
                Dim doc As New XmlDocument
                doc.Load(configFilePath)

                Dim settings As XmlNodeList = doc.DocumentElement.SelectNodes("/ConfigFile/Settings")

                ' Each setting is applied as soon as it is parsed. For example, a value such as
                ' "yes" makes CBool throw InvalidCastException at that setting. The settings
                ' before it are already updated, and all later ones keep their previous values.
                If Not settings.Item(0).SelectSingleNode("CreateTablesFromScratch") Is Nothing Then
                    CreateTablesFromScratch = CBool(settings.Item(0).SelectSingleNode("CreateTablesFromScratch").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("SortRecordsBySeqNum") Is Nothing Then
                    SortRecordsBySeqNum = CBool(settings.Item(0).SelectSingleNode("SortRecordsBySeqNum").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("PrintCustomFieldName") Is Nothing Then
                    PrintCustomFieldName = CBool(settings.Item(0).SelectSingleNode("PrintCustomFieldName").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("KillQuickBooksBeforeRunTask") Is Nothing Then
                    KillQuickBooksBeforeRunTask = CBool(settings.Item(0).SelectSingleNode("KillQuickBooksBeforeRunTask").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("CreateSDKCoreLogFileOnEachTaskRun") Is Nothing Then
                    CreateSDKCoreLogFileOnEachTaskRun = CBool(settings.Item(0).SelectSingleNode("CreateSDKCoreLogFileOnEachTaskRun").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("PopulateMultiThreading") Is Nothing Then
                    PopulateMultiThreading = CBool(settings.Item(0).SelectSingleNode("PopulateMultiThreading").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("WelcomeWindows") Is Nothing Then
                    WelcomeWindows = CBool(settings.Item(0).SelectSingleNode("WelcomeWindows").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("DoNotCheckForUpdate") Is Nothing Then
                    DoNotCheckForUpdate = CBool(settings.Item(0).SelectSingleNode("DoNotCheckForUpdate").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("SupportUserDataField") Is Nothing Then
                    SupportUserDataField = CBool(settings.Item(0).SelectSingleNode("SupportUserDataField").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("SaveXmlRsRefreshTask") Is Nothing Then
                    SaveXmlRsRefreshTask = CBool(settings.Item(0).SelectSingleNode("SaveXmlRsRefreshTask").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("SaveXmlRsUpdateTask") Is Nothing Then
                    SaveXmlRsUpdateTask = CBool(settings.Item(0).SelectSingleNode("SaveXmlRsUpdateTask").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("SaveXmlRsQuickBooksReport") Is Nothing Then
                    SaveXmlRsQuickBooksReport = CBool(settings.Item(0).SelectSingleNode("SaveXmlRsQuickBooksReport").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("SaveXmlRsPopulateTask") Is Nothing Then
                    SaveXmlRsPopulateTask = CBool(settings.Item(0).SelectSingleNode("SaveXmlRsPopulateTask").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("QuantityOfRecordsToRqPerQuery") Is Nothing Then
                    ' Text that is not numeric, or that is outside the Integer range, makes CInt
                    ' throw. That stops the remaining settings in the same way as a bad Boolean.
                    QuantityOfRecordsToRqPerQuery = CInt(settings.Item(0).SelectSingleNode("QuantityOfRecordsToRqPerQuery").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("AppendXmlResponseOnFile") Is Nothing Then
                    AppendXmlResponseOnFile = CBool(settings.Item(0).SelectSingleNode("AppendXmlResponseOnFile").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("SetOperationFieldToNULL") Is Nothing Then
                    SetOperationFieldToNULL = CBool(settings.Item(0).SelectSingleNode("SetOperationFieldToNULL").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("SetOperationFieldToResult") Is Nothing Then
                    SetOperationFieldToResult = CBool(settings.Item(0).SelectSingleNode("SetOperationFieldToResult").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("RunningOnTerminalServer") Is Nothing Then
                    RunningOnTerminalServer = CBool(settings.Item(0).SelectSingleNode("RunningOnTerminalServer").InnerText)
                End If
                If Not settings.Item(0).SelectSingleNode("LSSchedulerToSystemTray") Is Nothing Then
                    LSSchedulerToSystemTray = CBool(settings.Item(0).SelectSingleNode("LSSchedulerToSystemTray").InnerText)
                End If
            End If

        Catch ex As Exception
            ' Parse errors and missing nodes end up here. Load then carries on with the company
            ' files, databases and tasks.
            glog.LogEntry(gError, "LoadSettings:" & ex.Message, gMyName, False)
        End Try
    End Sub

End Class
