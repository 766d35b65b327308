Namespace Global.Enumerations

    ''' <summary>
    ''' The log file (glog in SDKQBConnection, gLog in SDKDatabase). Each library that makes one
    ''' writes to its own file, named after it and its version, in the app's "Log Files" folder
    ''' (the folder SDKCore writes its responses to). LogEntry is called from catch blocks and
    ''' background threads, so it never throws and writes one line at a time.
    ''' </summary>
    Public Class LSLogFile
        Private Shared ReadOnly writeLock As New Object
        Public LogFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\YourCompanyName\YourAppName\Log Files"
        Public LogFilePath As String = ""

        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Sub New()
            Dim maker As Reflection.AssemblyName = Reflection.Assembly.GetCallingAssembly().GetName()
            LogFilePath = LogFolder & "\" & maker.Name & "_" & maker.Version.ToString & ".log"
        End Sub

        ''' <summary>
        ''' Appends "time TAB severity TAB source TAB message", creating the folder when needed.
        ''' </summary>
        Public Sub LogEntry(ByVal _severity As String, ByVal _message As String, Optional ByVal _source As String = "", Optional ByVal _writeToDebug As Boolean = False)
            Try
                Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & _severity & vbTab & _source & vbTab & _message
                SyncLock writeLock
                    IO.Directory.CreateDirectory(LogFolder)
                    IO.File.AppendAllText(LogFilePath, line & vbCrLf)
                End SyncLock
                If _writeToDebug Then Debug.WriteLine(line)
            Catch
            End Try
        End Sub
    End Class

End Namespace
