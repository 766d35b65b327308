Imports System.Net
Imports System.Net.Sockets
Imports SDKQBConnection

''' <summary>
''' The qbXML builder against the QuickBooks stand-in, and the task mail. QuickBooks tests begin
''' behind the licence check: they open a session on the stand-in and set the session globals as
''' QBConnection.Connect does after the check.
''' </summary>
<Collection("QuickBooks session")>
Public Class CoreTests

    ''' <summary>
    ''' Builds a request of one aggregate, with a single child element only when element is not
    ''' empty, sends it, and returns the raw response text. NewClear empties the builder first, so
    ''' nothing from an earlier request is sent along.
    ''' </summary>
    Private Shared Function Query(request As String, element As String, value As String) As String
        Dim builder As New XMLBLDR
        builder.NewClear()
        builder.OpenAggregateOnly(request)
        If element <> "" Then builder.CreateElement(element, value)
        builder.EndAggregate(request)
        Return builder.NewSendRequest()
    End Function

    <Fact>
    Public Sub NewSendRequestSendsAQueryAndGetAttributesReadsItsStatus()
        ' The company file name is unique per run, under the temp folder, and is deleted in
        ' Finally, so no two runs share a file.
        Dim companyFile As String = Path.Combine(Path.GetTempPath(), "coretests_" & Guid.NewGuid().ToString("N") & ".xml")
        QBSession.Open(companyFile)
        Try
            gResponse = Query("CompanyQueryRq", "", "")
            ' GetAttributes reads the status of the Company response from the gResponse global
            ' into gStatusCode, gStatusSeverity and gStatusMessage, which is why the response is
            ' stored there first.
            GetAttributes("Company")

            Assert.Equal("0", gStatusCode)
            Assert.Equal("Info", gStatusSeverity)
            Assert.Contains("<CompanyRet>", gResponse)
        Finally
            QBSession.Close()
            File.Delete(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub ValuesWithXmlCharactersAreEscapedSoQuickBooksCanReadTheRequest()
        Dim companyFile As String = Path.Combine(Path.GetTempPath(), "coretests_" & Guid.NewGuid().ToString("N") & ".xml")
        QBSession.Open(companyFile)
        Try
            ' The ampersand and angle brackets in the name would break the XML if sent raw. A
            ' reply with status 1 (no matching object) shows that the request was read as a query
            ' rather than refused.
            gResponse = Query("CustomerQueryRq", "FullName", "Smith & Sons <West>")
            GetAttributes("Customer")

            Assert.Equal("1", gStatusCode)
            Assert.Equal("A query request did not find a matching object in QuickBooks", gStatusMessage)
        Finally
            QBSession.Close()
            File.Delete(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub ColumnNamesGetThePrefixOnlyForAWholeReservedWord()
        ' CorrectFieldName takes the database type from the gDatabaseSchema global, so a MySQL
        ' schema is put in its place and the old one restored in Finally.
        Dim schema As Database = gDatabaseSchema
        gDatabaseSchema = New Database With {.DbType = Enumerations.DatabaseType.MySQL}
        Try
            ' Date is returned unchanged while Select gets the Col_ prefix.
            Assert.Equal("Date", CorrectFieldName("Date", False))
            Assert.Equal("Col_Select", CorrectFieldName("Select", False))
        Finally
            gDatabaseSchema = schema
        End Try
    End Sub

    <Fact>
    Public Sub NewSendRequestWithoutASessionReturnsEmptyAndSetsTheError()
        ' A new RequestProcessor2 with an empty ticket has no open session. The query therefore
        ' returns an empty string, and gResponseQBError carries the error text.
        gmyRqPro = New QBXMLRP2Lib.RequestProcessor2
        gTicket = ""
        gResponseQBError = ""

        Assert.Equal("", Query("CompanyQueryRq", "", ""))
        Assert.NotEqual("", gResponseQBError)
    End Sub

    ''' <summary>
    ''' A failed task is mailed through a one-message SMTP listener on 127.0.0.1, with the mail
    ''' settings in EmailSettings.xml beside the config file. QBInterface sends nothing in September
    ''' (its expiry check).
    ''' </summary>
    <Fact>
    Public Sub SendEmailNotificationMailsAFailedTask()
        ' Port 0 lets the system pick a free port, which is read back from LocalEndpoint and
        ' written into the mail settings.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        ' The listener answers on a worker task, so the mail can be sent from this thread at the
        ' same time.
        Dim received = Threading.Tasks.Task.Run(Function() ReceiveOneMail(listener))

        Dim settingsFile As String = gConfig.configFilePathFolder & "\EmailSettings.xml"
        Directory.CreateDirectory(gConfig.configFilePathFolder)
        ' SendOnFailure is True and SendOnSuccess is False. The call below reports a failure, so
        ' outside September exactly one mail is expected.
        File.WriteAllText(settingsFile, "<EmailSettings><SmtpServer>127.0.0.1</SmtpServer><SmtpPort>" & port & "</SmtpPort>" &
                          "<From>sync@example.com</From><To>admin@example.com</To>" &
                          "<SendOnSuccess>False</SendOnSuccess><SendOnFailure>True</SendOnFailure></EmailSettings>")
        Try
            gTask = New Task With {.Name = "Nightly"}
            gErrorList = New List(Of ErrorClass) From {New ErrorClass With {.TableName = "Customer", .FunctionFail = "UpdateQB", .ErrorMessage = "boom"}}

            ' The reason text and the error message in gErrorList both end up in the mail body, as
            ' the asserts below check.
            Call New QBInterface().SendEmailNotification(False, True, "Database not reachable")

            If Date.Now.Month = 9 Then
                ' With nothing sent, Wait gives up after two seconds and returns False.
                Assert.False(received.Wait(2000))
            Else
                Assert.True(received.Wait(10000))
                Dim mail As String = received.Result
                Assert.Contains("RCPT TO:<admin@example.com>", mail)
                Assert.Contains("Subject: Task Nightly failed", mail)
                Assert.Contains("Reason: Database not reachable", mail)
                Assert.Contains("boom", mail)
            End If
        Finally
            listener.Stop()
            File.Delete(settingsFile)
        End Try
    End Sub

    ' Answers one SMTP session and returns everything the client sent.
    Private Shared Function ReceiveOneMail(listener As TcpListener) As String
        Dim dialog As New Text.StringBuilder
        ' Accepts a single client and records every line it sends. The server greets first with
        ' 220, because an SMTP client waits for that before its first command.
        Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream)
            Dim writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
            writer.WriteLine("220 localhost")
            Dim inData As Boolean = False
            ' Each command line gets 250 OK except DATA, which gets 354 and then the body up to a
            ' lone dot, and QUIT, which gets 221 and ends the loop. A closed connection, where
            ' ReadLine gives Nothing, ends it too.
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                dialog.AppendLine(line)
                ' Body lines are recorded but not answered; only the lone dot that ends the body
                ' is acknowledged.
                If inData Then
                    If line = "." Then
                        inData = False
                        writer.WriteLine("250 OK")
                    End If
                ElseIf line.StartsWith("DATA") Then
                    inData = True
                    writer.WriteLine("354 End data with <CRLF>.<CRLF>")
                ElseIf line.StartsWith("QUIT") Then
                    writer.WriteLine("221 Bye")
                    Exit Do
                Else
                    writer.WriteLine("250 OK")
                End If
            Loop
        End Using
        Return dialog.ToString()
    End Function

End Class
