' Holds the process-wide state shared by the connector: QuickBooks session values, one connection
' and command per database backend, task and status objects, and a list of collected errors. Its
' routines encode and check an access code, parse clock times, record errors, detect and end the
' QBW32 process, and locate and edit the per-user QuickBooks INI file. Errors gathered by NewError
' go into gErrorList until PopulateErrorTables writes them out. That routine, like
' GetDataRecordsToUpdateByTableName, picks a backend-specific routine from gDatabaseSchema.DbType,
' and the writers run on the matching module-level connection, which must already be open.
Imports SDKDatabase
Imports System.Xml
Imports System.IO
Imports MySql.Data
Imports MySql.Data.MySqlClient

Partial Public Module Module_SDKCore

    ''' <summary>
    ''' While this is False, KillQuickBooks returns False at once and leaves every process running.
    ''' </summary>
    Public gConnected As Boolean
    Public gCompany As New Company
    Public gCompanyPath As String = ""
    Public gBlockSize As Integer
    Public gQBVersion As Decimal
    Public gQBXmlVersion As String = ""
    Public gMyName As String = "SDKQBConnection"
    Public gAppName As String = "YourAppName"
    Public gCompanyAppName As String = "YourCompanyName"
    ''' <summary>
    ''' Every exception caught in this module is logged here, with gMyName as the source and one of
    ''' the severity codes below.
    ''' </summary>
    Public glog As New Enumerations.LSLogFile()
    Public gTicket As String
    Public gmyRqPro As New QBXMLRP2Lib.RequestProcessor2
    Public gConnectionErrorMessage As String = ""
    Public gResponseNode As XmlNode
    ''' <summary>
    ''' Single-letter severity codes passed as the first argument of glog.LogEntry.
    ''' </summary>
    Public gError As String = "E"
    Public gInfo As String = "I"
    Public gWarning As String = "W"
    Public gQBCA As Boolean = False
    Public gQBUK As Boolean = False
    Public gQBAU As Boolean = False
    Public gCompanyName As String = ""
    Public gAppendData As String = ""
    ''' <summary>
    ''' When True, NewError returns without recording anything.
    ''' </summary>
    Public gCancel As Boolean = False
    Public gTableNameTracing As String = ""
    Public gTaskToRunQueue As New Queue(Of String)
    ''' <summary>
    ''' NewError adds to this list when no other list is passed, and PopulateErrorTables writes each
    ''' entry to error_table.
    ''' </summary>
    Public gErrorList As New List(Of ErrorClass)
    Public gUpdateByLineID As Boolean = False
    Public gTxnLineItemIDKEY As New List(Of String)
    Public gSDKDBVer As Long

    ''' <summary>
    ''' The error-table writers assign a fresh command to the matching command field and run it on
    ''' these connections, but never open one themselves.
    ''' </summary>
    Public oConnSQL As New SqlClient.SqlConnection
    Public commandSQL As New SqlClient.SqlCommand
    Public oConnAccess As OleDb.OleDbConnection
    Public commandAccess As OleDb.OleDbCommand
    Public oConnMySQL As New MySqlClient.MySqlConnection
    Public commandMySQL As New MySqlClient.MySqlCommand
    Public oConnOracle As New Oracle.ManagedDataAccess.Client.OracleConnection
    Public commandOracle As New Oracle.ManagedDataAccess.Client.OracleCommand

    Public dataReaderSql As SqlClient.SqlDataReader
    Public dataReaderDataExtRetSql As SqlClient.SqlDataReader
    Public dataReaderAccess As OleDb.OleDbDataReader
    Public dataReaderDataExtRetAccess As OleDb.OleDbDataReader
    Public dataReaderMySql As MySqlClient.MySqlDataReader
    Public dataReaderDataExtRetMySql As MySqlClient.MySqlDataReader
    Public dataReaderOracle As Oracle.ManagedDataAccess.Client.OracleDataReader
    Public dataReaderDataExtRetOracle As Oracle.ManagedDataAccess.Client.OracleDataReader
    Public gSupportSubTablesPopulate As Boolean
    Public gSetOperationFieldToNULL As Boolean
    Public gSetOperationFieldToResult As Boolean
    Public gDatabaseDLL As New SDKDatabase.QcDatabase

    Public appDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    Public gConfig As New Config
    Public gTask As New Task
    Public gEmail As New LSEmailNotification.LSEmail
    Public gTxnDeletedRetList As New List(Of TxnDeletedRet)
    Public gListDeletedRetList As New List(Of ListDeletedRet)
    Public gTaskStatuses As New TaskStatuses
    Public gTaskStatus As New TaskStatus
    Public gDataExtDef As New DataExtDefs
    Public dataReaderObject As Object = Nothing
    Public gXmlBuilder As New XMLBLDR
    Public gResponse As String = ""
    Public gResponseQBError As String = ""
    Public gTable As New QBTable
    Public gTableList As New QBTables
    Public gEnum As New Enumerations.QBEnumerations
    Public gStatusCode As String = ""
    Public gStatusSeverity As String = ""
    Public gStatusMessage As String = ""
    Public gRetCount As String = ""
    Public gIteratorRemainingCount As String = ""
    Public gIteratorID As String = ""
    ''' <summary>
    ''' Its DbType selects the backend branch in PopulateErrorTables and
    ''' GetDataRecordsToUpdateByTableName.
    ''' </summary>
    Public gDatabaseSchema As New Database
    Public gtotalRecord As Integer = 0
    Public gSupportUserDataField As Boolean = False
    Public gConnectionString As String = ""
    Public gRuningAtServerStart As Boolean = False
    Public gIDKEYUpdating As String = ""
    Public gUserData As String = ""
    Public gTraceFileCount As Integer = 0
    ''' <summary>
    ''' Both CheckIfQuickBooksIsOpen and KillQuickBooks set this as a side effect, so it reflects
    ''' whichever of them ran last.
    ''' </summary>
    Public gWasQuickBooksOpen As Boolean = False
    Public gQuickBooksPath As String = ""
    Public gRepeatedError As String = ""
    Public gPopulateMultiThreading As Boolean = True
    Public gCreateSDKCoreLogFileOnEachTaskRun As Boolean = True
    Public gKillQuickBooksBeforeRunTask As Boolean = False
    Public gPrintCustomFieldName As Boolean = True
    Public gCreateTablesFromScratch As Boolean = False
    Public gCurrencyQueried As Boolean = False
    Public gSortRecordsBySeqNum As Boolean = True
    Public gAmountRecordsPerQuery As Integer = 100
    Public gRecordSent As Integer = 0
    Public gOperationResult As String = ""
    Public gCustomFieldList As New List(Of String)
    Public MaxKB As Integer = 10
    ''' <summary>
    ''' Added to each character code when encoding and subtracted when checking, so each character
    ''' moves 32 code points.
    ''' </summary>
    Const EncryptionFactor As Int32 = 32
    Public Const gQueryingQB As String = "Querying QuickBooks"
    Public Const gQueriedQB As String = "QuickBooks Queried"
    Public Const gSendingToDB As String = "Sending records to database"

    '*********************************************************** Function Definition ******************************************************************
    Public Function EncrypterAccessCode() As String
        Dim ls_res As String
        Dim key = "<ACCESS_CODE>"
        ls_res = ""

        ' Each character is shifted up by EncryptionFactor, so "A" (code 65) becomes "a" (code
        ' 97); the output has the same length as key.
        For Each c As String In key
            ls_res += Chr(Asc(c) + EncryptionFactor)
        Next

        Return ls_res
    End Function

    ''' <summary>
    ''' Returns True only when shifting every input character down by EncryptionFactor rebuilds key
    ''' exactly. A wrong length or any single wrong character gives False.
    ''' </summary>
    Public Function UnEncrypterAccessCode(_EncrypterAccessCode As String) As Boolean
        Dim ls_res As String
        Dim key = "<ACCESS_CODE>"
        ls_res = ""

        For Each c As String In _EncrypterAccessCode
            ' A character with a code below 32 gives Chr a negative argument, which throws, and
            ' nothing in this function catches it.
            ls_res += Chr(Asc(c) - EncryptionFactor)
        Next

        If key = ls_res Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Turns "h:mm AM/PM" into a 24-hour hour and a minute through the ByRef arguments. The string
    ''' pieces are converted implicitly when assigned to the Integer parameters.
    ''' </summary>
    Public Sub TimeSplitter(ByVal _time As String, ByRef _hour As Integer, ByRef _minutes As Integer)
        Try
            Dim array As String()

            array = Split(_time, ":")
            'Get the hour
            _hour = array(0)

            'Get the minutes and meridiem
            array = Split(array(1), " ")
            ' The minutes are taken from the text before the space, and the meridiem from the text
            ' after it.
            _minutes = array(0)

            ' "2:30 PM" gives hour 2, which becomes 14, and minutes 30. "12:45 PM" stays 12,
            ' because only hours below 12 are moved.
            If array(1) = "PM" And _hour < 12 Then
                _hour = _hour + 12
            End If
            ' 12 AM is hour 0.
            If array(1) = "AM" And _hour = 12 Then _hour = 0
        Catch ex As Exception
            ' Any parse failure, such as "14:05" with no space and meridiem, ends here. Both
            ' outputs are then overwritten with the current clock time, even if the hour was
            ' already set.
            glog.LogEntry(gError, ex.Message & ". Method: TimeSplitter", gMyName, False)
            _hour = Date.Now.Hour
            _minutes = Date.Now.Minute
        End Try
    End Sub

    ''' <summary>
    ''' Builds an ErrorClass stamped with the current local time as text. It adds the entry to
    ''' _ErrorList when one is passed, otherwise to gErrorList. Nothing is recorded while gCancel is
    ''' True.
    ''' </summary>
    Public Sub NewError(Optional ByVal _TableName As String = "",
                        Optional ByVal _FunctionFail As String = "",
                        Optional ByVal _ErrorMessage As String = "",
                        Optional ByVal _IDKEY As String = "",
                        Optional ByRef _ErrorList As List(Of ErrorClass) = Nothing)
        Try
            If gCancel Then Exit Sub
            Dim newEr As New ErrorClass
            With newEr
                ' The time is stored as a string, so the writers must parse it back with
                ' Convert.ToDateTime, which uses the same current culture.
                .TimeCreated = Date.Now.ToString
                .IDKEY = _IDKEY
                .TableName = _TableName
                .FunctionFail = _FunctionFail
                .ErrorMessage = _ErrorMessage
            End With
            If IsNothing(_ErrorList) = True Then
                gErrorList.Add(newEr)
            Else
                _ErrorList.Add(newEr)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: NewError", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Looks for a running process named QBW32 by name only, without an extension. It returns True
    ''' when at least one is found and mirrors the result into gWasQuickBooksOpen; it also returns
    ''' False if the lookup throws.
    ''' </summary>
    Public Function CheckIfQuickBooksIsOpen() As Boolean
        Try
            Dim all_process_list() As Process = Process.GetProcessesByName("QBW32")
            If all_process_list.Length > 0 Then
                gWasQuickBooksOpen = True
                Return True
            Else
                gWasQuickBooksOpen = False
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckIfQuickBooksIsOpen", gMyName, False)
            gWasQuickBooksOpen = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ends every running QBW32 process, but only while gConnected is True. It returns True once
    ''' all of them were killed, and False when not connected, when none run, or when Kill throws
    ''' partway through the list.
    ''' </summary>
    Public Function KillQuickBooks() As Boolean
        Try
            If gConnected = False Then Return False
            Dim all_process_list() As Process = Process.GetProcessesByName("QBW32")
            If all_process_list.Length > 0 Then
                gWasQuickBooksOpen = True
            Else
                gWasQuickBooksOpen = False
                Return False
            End If
            If all_process_list.Length = 0 Then
                Return False
            End If
            For i = 0 To all_process_list.Length - 1
                all_process_list(i).Kill()
                gWasQuickBooksOpen = False
            Next
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: KillQuickBooks", gMyName, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This and the next two functions only forward to a Populate call. Any exception becomes a log
    ''' entry and a False result, so callers see a Boolean and never an exception.
    ''' </summary>
    Public Function GetCompanyPreferences() As Boolean
        Try
            Return Preferences.Populate()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetCompanyPreferences", gMyName, False)
            Return False
        End Try
    End Function

    Public Function GetQuickBooksSetting() As Boolean
        Try
            Return Host.Populate()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetQuickBooksSetting", gMyName, False)
            Return False
        End Try
    End Function

    Public Function GetDataExtDefFromQB() As Boolean
        Try
            Return gDataExtDef.Populate()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataExtDefFromQB", gMyName, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Puts an apostrophe in front of the fourth line of the current user's QBWUSER.INI. The folder
    ''' is found from the QuickBooks install path returned by GetQBW32Path.
    ''' </summary>
    Public Sub CommentQuickBooksDatafile()
        Try
            glog.LogEntry(gInfo, "Commenting QuickBooks datafile.", gMyName, False)
            Dim configFile As String = ""
            Dim _Path As String = GetQBW32Path()
            If _Path = "" Then
                glog.LogEntry(gError, ". Method: Comment QuickBooks Datafile wasn't found", gMyName, False)
                Exit Sub
            End If
            Dim result() As String
            result = Split(_Path, "\")
            ' The path is split on backslashes and the fourth part is used as the folder name:
            ' "C:\A\B\C\QBW32.EXE" gives "C". A path with fewer than four parts throws, and the
            ' exception is logged.
            Dim QuickBooksDOSName As String = result(3)

            If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile).ToString + "\AppData\Local\Intuit\" & QuickBooksDOSName & "\QBWUSER.INI") Then
                configFile = (Environment.GetFolderPath(Environment.SpecialFolder.UserProfile).ToString + "\AppData\Local\Intuit\" & QuickBooksDOSName & "\QBWUSER.INI")
            End If

            Dim configData As String()
            ' If the INI file doesn't exist, configFile is still "". ReadAllLines then throws, the
            ' exception is logged, and nothing is written.
            configData = IO.File.ReadAllLines(configFile)
            ' Index 3 is the fourth line, and a file with fewer lines throws here. Each call adds
            ' one more apostrophe, so running it twice leaves two.
            configData(3) = "'" & configData(3)
            IO.File.WriteAllLines(configFile, configData)
            glog.LogEntry(gInfo, "QuickBooks datafilecommented.", gMyName, False)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CommentQuickBooksDatafile", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the last line of QBINSTANCEFINDER17.INI under the common application data folder and
    ''' returns the text after its first "=". It returns "" when the file is missing or on any
    ''' exception.
    ''' </summary>
    Public Function GetQBW32Path() As String
        Try
            Dim fullFilePath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).ToString + "\Intuit\QuickBooks\QBINSTANCEFINDER17.INI"
            Dim output As String
            Dim lines As String()
            If File.Exists(fullFilePath) Then
                Dim textArray As String()
                Dim str As String
                output = ""
                textArray = System.IO.File.ReadAllLines(fullFilePath)
                str = textArray(textArray.Length - 1)
                ' Split returns the text between the first and second "=" as element 1. A last
                ' line with no "=" makes lines(1) throw, and the catch turns that into "".
                lines = Split(str, "=")
                If lines.Length > 0 Then
                    output = lines(1)
                Else
                    output = ""
                End If
                Return output
            End If
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetQBW32Path", gMyName, False)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes gErrorList to error_table through the writer for the current DbType, and does nothing
    ''' when the list is empty. A DbType with no Case here writes nothing. The list is not cleared
    ''' afterwards, so call NewErrorList to avoid writing the same entries twice.
    ''' </summary>
    Public Sub PopulateErrorTables()
        Try
            If gErrorList.Count = 0 Then Exit Sub
            glog.LogEntry(gInfo, "Populating error_table to database: " & gTask.DatabaseName, gMyName, False)
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    PopulateErrorTablesAccess()

                ' Both Azure and SQLServer write through oConnSQL with SqlClient. MySQL uses
                ' the MySQL connector connection.
                Case Enumerations.DatabaseType.Azure
                    PopulateErrorTablesSqlServer()

                Case Enumerations.DatabaseType.SQLServer
                    PopulateErrorTablesSqlServer()

                Case Enumerations.DatabaseType.MySQL
                    PopulateErrorTablesMySQLServer()

                Case Enumerations.DatabaseType.Oracle
                    PopulateErrorTablesOracle()

            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating error_table to database. " & ex.Message, gMyName, False)
            ' The failure is added to gErrorList itself, so it is only written to the database by
            ' a later call.
            NewError("ModuleDLL", "PopulateErrorTables", ex.Message)
        End Try
    End Sub
    Private Sub PopulateErrorTablesAccess()
        Dim query As String = ""
        Dim columns As String = ""
        Dim values As String = ""

        Try

            For Each myErrorclass In gErrorList
                columns = ""
                values = ""
                query = "INSERT INTO error_table ( "

                commandAccess = New OleDb.OleDbCommand
                With commandAccess
                    .Parameters.Clear()
                    ' Every other column adds a leading comma, so the column list starts cleanly
                    ' only because TimeCreated comes first; NewError always sets it.
                    If myErrorclass.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myErrorclass.TimeCreated))
                        columns += "TimeCreated"
                        values += "@TimeCreated"
                    End If

                    If myErrorclass.IDKEY <> "" Then
                        ' OleDb binds parameters by position, not by name, so parameters must be
                        ' added in the same order as their placeholders appear in values.
                        .Parameters.AddWithValue("@IDKEY", myErrorclass.IDKEY)
                        columns += ",IDKEY"
                        values += ",@IDKEY"
                    End If

                    If myErrorclass.TableName <> "" Then
                        .Parameters.AddWithValue("@TableName", myErrorclass.TableName)
                        columns += ",TableName"
                        values += ",@TableName"
                    End If

                    If myErrorclass.FunctionFail <> "" Then
                        .Parameters.AddWithValue("@FunctionFail", myErrorclass.FunctionFail)
                        columns += ",FunctionFail"
                        values += ",@FunctionFail"
                    End If

                    If myErrorclass.ErrorMessage <> "" Then
                        .Parameters.AddWithValue("@ErrorMessage", myErrorclass.ErrorMessage)
                        columns += ",ErrorMessage"
                        values += ",@ErrorMessage"
                    End If

                    query = query & columns & " ) VALUES ( " & values & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = query
                End With

                ' Each row is sent as its own statement, with no transaction. An exception stops
                ' the loop, rows already inserted stay, and later entries are skipped.
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: PopulateErrorTablesAccess. Query: " & query, gMyName, False)
            NewError("ModuleDLL", "PopulateErrorTablesAccess", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as the Access writer, but on oConnSQL, which the Azure and SQLServer database
    ''' types share. SqlClient binds parameters by name.
    ''' </summary>
    Private Sub PopulateErrorTablesSqlServer()
        Dim query As String = ""
        Dim columns As String = ""
        Dim values As String = ""

        Try

            For Each myErrorclass In gErrorList
                columns = ""
                values = ""
                query = "INSERT INTO error_table ( "

                commandSQL = New SqlClient.SqlCommand
                With commandSQL
                    .Parameters.Clear()
                    If myErrorclass.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myErrorclass.TimeCreated))
                        columns += "TimeCreated"
                        values += "@TimeCreated"
                    End If

                    If myErrorclass.IDKEY <> "" Then
                        .Parameters.AddWithValue("@IDKEY", myErrorclass.IDKEY)
                        columns += ",IDKEY"
                        values += ",@IDKEY"
                    End If

                    If myErrorclass.TableName <> "" Then
                        .Parameters.AddWithValue("@TableName", myErrorclass.TableName)
                        columns += ",TableName"
                        values += ",@TableName"
                    End If

                    If myErrorclass.FunctionFail <> "" Then
                        .Parameters.AddWithValue("@FunctionFail", myErrorclass.FunctionFail)
                        columns += ",FunctionFail"
                        values += ",@FunctionFail"
                    End If

                    If myErrorclass.ErrorMessage <> "" Then
                        .Parameters.AddWithValue("@ErrorMessage", myErrorclass.ErrorMessage)
                        columns += ",ErrorMessage"
                        values += ",@ErrorMessage"
                    End If

                    query = query & columns & " ) VALUES ( " & values & " )"
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = query
                End With

                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: PopulateErrorTablesSqlServer. Query: " & query, gMyName, False)
            NewError("ModuleDLL", "PopulateErrorTablesSqlServer", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as the Access writer, using the MySQL connector connection oConnMySQL with
    ''' @-named parameters.
    ''' </summary>
    Private Sub PopulateErrorTablesMySQLServer()
        Dim query As String = ""
        Dim columns As String = ""
        Dim values As String = ""

        Try

            For Each myErrorclass In gErrorList
                columns = ""
                values = ""
                query = "INSERT INTO error_table ( "

                commandMySQL = New MySqlClient.MySqlCommand
                With commandMySQL
                    .Parameters.Clear()
                    If myErrorclass.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myErrorclass.TimeCreated))
                        columns += "TimeCreated"
                        values += "@TimeCreated"
                    End If

                    If myErrorclass.IDKEY <> "" Then
                        .Parameters.AddWithValue("@IDKEY", myErrorclass.IDKEY)
                        columns += ",IDKEY"
                        values += ",@IDKEY"
                    End If

                    If myErrorclass.TableName <> "" Then
                        .Parameters.AddWithValue("@TableName", myErrorclass.TableName)
                        columns += ",TableName"
                        values += ",@TableName"
                    End If

                    If myErrorclass.FunctionFail <> "" Then
                        .Parameters.AddWithValue("@FunctionFail", myErrorclass.FunctionFail)
                        columns += ",FunctionFail"
                        values += ",@FunctionFail"
                    End If

                    If myErrorclass.ErrorMessage <> "" Then
                        .Parameters.AddWithValue("@ErrorMessage", myErrorclass.ErrorMessage)
                        columns += ",ErrorMessage"
                        values += ",@ErrorMessage"
                    End If

                    query = query & columns & " ) VALUES ( " & values & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = query
                End With

                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: PopulateErrorTablesMySQLServer. Query: " & query, gMyName, False)
            NewError("ModuleDLL", "PopulateErrorTablesMySQLServer", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as the other writers on oConnOracle, but Oracle bind variables use a colon
    ''' prefix. Each parameter is therefore named without "@", and the placeholder is written as
    ''' ":name".
    ''' </summary>
    Private Sub PopulateErrorTablesOracle()
        Dim query As String = ""
        Dim columns As String = ""
        Dim values As String = ""

        Try

            For Each myErrorclass In gErrorList
                columns = ""
                values = ""
                query = "INSERT INTO error_table ( "

                commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                With commandOracle
                    .Parameters.Clear()
                    If myErrorclass.TimeCreated <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(myErrorclass.TimeCreated)))
                        columns += "TimeCreated"
                        values += ":TimeCreated"
                    End If

                    If myErrorclass.IDKEY <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IDKEY", myErrorclass.IDKEY))
                        columns += ",IDKEY"
                        values += ",:IDKEY"
                    End If

                    If myErrorclass.TableName <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", myErrorclass.TableName))
                        columns += ",TableName"
                        values += ",:TableName"
                    End If

                    If myErrorclass.FunctionFail <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FunctionFail", myErrorclass.FunctionFail))
                        columns += ",FunctionFail"
                        values += ",:FunctionFail"
                    End If

                    If myErrorclass.ErrorMessage <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ErrorMessage", myErrorclass.ErrorMessage))
                        columns += ",ErrorMessage"
                        values += ",:ErrorMessage"
                    End If

                    query = query & columns & " ) VALUES ( " & values & " )"
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = query
                End With

                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: PopulateErrorTablesOracle. Query: " & query, gMyName, False)
            NewError("ModuleDLL", "PopulateErrorTablesOracle", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the list object instead of clearing it. Any code still holding the old list keeps
    ''' its entries, and later NewError calls without an explicit list go to the new one.
    ''' </summary>
    Public Sub NewErrorList()
        gErrorList = New List(Of ErrorClass)
    End Sub

    ''' <summary>
    ''' Returns whatever the backend-specific routine returns, typed as Object because there is no
    ''' As clause. It returns Nothing for a database type without a branch, or when any exception is
    ''' caught and recorded.
    ''' </summary>
    Public Function GetDataRecordsToUpdateByTableName(_tableNameDB As String)
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    Return GetDataRecordsToUpdateByTableNameAccess(_tableNameDB)

                Case Enumerations.DatabaseType.Azure
                    Return GetDataRecordsToUpdateByTableNameSql(_tableNameDB)

                Case Enumerations.DatabaseType.SQLServer
                    Return GetDataRecordsToUpdateByTableNameSql(_tableNameDB)

                Case Enumerations.DatabaseType.MySQL
                    Return GetDataRecordsToUpdateByTableNameMySql(_tableNameDB)

                Case Enumerations.DatabaseType.Oracle
                    Return GetDataRecordsToUpdateByTableNameOracle(_tableNameDB)

                Case Else
                    Return Nothing

            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsToUpdateByTableName", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToUpdateByTableName", ex.Message)
            Return Nothing
        End Try
    End Function

End Module
