Namespace Global.LSEmailNotification

    ''' <summary>
    ''' Mails the result of a task over SMTP. The settings live in EmailSettings.xml beside the
    ''' config file:
    ''' &lt;EmailSettings&gt;&lt;SmtpServer/&gt;&lt;SmtpPort/&gt;&lt;From/&gt;&lt;To/&gt;&lt;SendOnSuccess/&gt;&lt;SendOnFailure/&gt;&lt;/EmailSettings&gt;
    ''' with the recipients in To separated by ";" and the two flags True or False.
    ''' </summary>
    Public Class LSEmail

        Public SmtpServer As String = ""
        Public SmtpPort As Integer = 25
        Public From As String = ""
        Public Recipients As String = ""
        Public SendOnSuccess As Boolean = False
        Public SendOnFailure As Boolean = False

        ''' <summary>
        ''' Reads the settings; a missing file or element leaves the value as it is.
        ''' </summary>
        Public Sub Load()
            Try
                Dim settingsFile As String = SDKQBConnection.gConfig.configFilePathFolder & "\EmailSettings.xml"
                If Not IO.File.Exists(settingsFile) Then Exit Sub
                Dim doc As New Xml.XmlDocument
                doc.Load(settingsFile)
                Dim root As Xml.XmlNode = doc.DocumentElement
                If root.SelectSingleNode("SmtpServer") IsNot Nothing Then SmtpServer = root.SelectSingleNode("SmtpServer").InnerText
                If root.SelectSingleNode("SmtpPort") IsNot Nothing Then SmtpPort = CInt(root.SelectSingleNode("SmtpPort").InnerText)
                If root.SelectSingleNode("From") IsNot Nothing Then From = root.SelectSingleNode("From").InnerText
                If root.SelectSingleNode("To") IsNot Nothing Then Recipients = root.SelectSingleNode("To").InnerText
                If root.SelectSingleNode("SendOnSuccess") IsNot Nothing Then SendOnSuccess = CBool(root.SelectSingleNode("SendOnSuccess").InnerText)
                If root.SelectSingleNode("SendOnFailure") IsNot Nothing Then SendOnFailure = CBool(root.SelectSingleNode("SendOnFailure").InnerText)
            Catch ex As Exception
                SDKQBConnection.glog.LogEntry(SDKQBConnection.gError, ex.Message & ". Method: LSEmail.Load", SDKQBConnection.gMyName, False)
            End Try
        End Sub

        ''' <summary>
        ''' Mails the task's result when the settings ask for it: a completed task when SendOnSuccess
        ''' is set, a failed one when SendOnFailure is set. The body lists the reason and one line
        ''' per error.
        ''' </summary>
        Public Sub SendEmailTaskNotification(ByVal _TaskName As String, ByVal _ErrorList As List(Of String), ByVal _TaskCompletes As Boolean, ByVal _TaskFails As Boolean, ByVal _TaskFailsReason As String)
            If Not ((_TaskCompletes And SendOnSuccess) Or (_TaskFails And SendOnFailure)) Then Exit Sub
            If SmtpServer = "" Or Recipients = "" Then Exit Sub

            Dim result As String = If(_TaskFails, "failed", "completed")
            Using message As New Net.Mail.MailMessage()
                message.From = New Net.Mail.MailAddress(From)
                For Each recipient As String In Recipients.Split(";"c)
                    If recipient.Trim <> "" Then message.To.Add(recipient.Trim)
                Next
                message.Subject = "Task " & _TaskName & " " & result
                Dim body As New Text.StringBuilder
                body.AppendLine("Task: " & _TaskName)
                body.AppendLine("Result: " & result)
                If _TaskFailsReason <> "" Then body.AppendLine("Reason: " & _TaskFailsReason)
                If _ErrorList IsNot Nothing AndAlso _ErrorList.Count > 0 Then
                    body.AppendLine()
                    body.AppendLine("Errors:")
                    For Each errorLine As String In _ErrorList
                        body.AppendLine(errorLine)
                    Next
                End If
                message.Body = body.ToString
                Using client As New Net.Mail.SmtpClient(SmtpServer, SmtpPort)
                    client.Send(message)
                End Using
            End Using
        End Sub

    End Class

End Namespace
