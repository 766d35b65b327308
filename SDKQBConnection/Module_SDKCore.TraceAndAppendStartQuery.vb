Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Xml
Imports System.IO
Imports System.Text.RegularExpressions
Imports SDKDatabase
Imports Enumerations
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports System.Data
Partial Public Module Module_SDKCore






    Public Sub WalkTxnDeletedRetQueryRs() 'iterator
        Try
            gTxnDeletedRetList = New List(Of TxnDeletedRet)
            Dim xmlDoc As New XmlDocument
            ' The response is re-parsed in full on each call, and the list is replaced first, so a
            ' parse failure leaves an empty list rather than the previous table's rows.
            xmlDoc.LoadXml(gResponse)
            Dim documentElement As XmlNodeList = xmlDoc.GetElementsByTagName("TxnDeletedQueryRs")
            If documentElement.Count > 0 Then  'were there any responses?
                gResponseNode = documentElement(0)
                ' gStatusCode must already hold this response's status before the call; it is read
                ' from the global, not from the node. A non-numeric value throws here and is
                ' reported through the Catch below.
                If Integer.Parse(gStatusCode) < 0 Then Exit Sub 'if error status on response exit
                ' An XPath starting with "//" searches from the document root, so every
                ' TxnDeletedRet anywhere in the response is collected, not only those under
                ' gResponseNode.
                Dim oList As XmlNodeList = gResponseNode.SelectNodes("//TxnDeletedRet") 'get all TxnDeletedRet nodes that are children of TxnDeletedQueryRs
                For i As Integer = 0 To oList.Count - 1 Step 1 'loop through all the nodes in the oList
                    Dim note As XmlNode = oList.Item(i) 'get the txnid node
                    WalkTxnDeletedRet(note, gTxnDeletedRetList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing TxnDeletedRet Table." & ex.Message, gMyName, False)
            NewError("TxnDeletedRet", "WalkTxnDeletedRetQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one TxnDeletedRet from a response node and adds it to the list. Missing child
    ''' elements leave the matching property unset instead of failing.
    ''' </summary>
    Private Sub WalkTxnDeletedRet(_TxnDeletedRet As XmlNode, ByRef _TxnDeletedRetList As List(Of TxnDeletedRet))
        Try
            If _TxnDeletedRet Is Nothing Then Exit Sub 'must have a txn node
            Dim oTxnDeletedRet As New TxnDeletedRet
            With oTxnDeletedRet
                'QuickBooks Response
                If Not _TxnDeletedRet.SelectSingleNode("./TxnDelType") Is Nothing Then _
                .TxnDelType = _TxnDeletedRet.SelectSingleNode("./TxnDelType").InnerText
                If Not _TxnDeletedRet.SelectSingleNode("./TxnID") Is Nothing Then _
                .TxnID = _TxnDeletedRet.SelectSingleNode("./TxnID").InnerText
                If Not _TxnDeletedRet.SelectSingleNode("./TimeCreated") Is Nothing Then _
                .TimeCreated = _TxnDeletedRet.SelectSingleNode("./TimeCreated").InnerText
                If Not _TxnDeletedRet.SelectSingleNode("./TimeDeleted") Is Nothing Then _
                .TimeDeleted = _TxnDeletedRet.SelectSingleNode("./TimeDeleted").InnerText
                If Not _TxnDeletedRet.SelectSingleNode("./TimeDeleted") Is Nothing Then _
                .TimeDeleted = _TxnDeletedRet.SelectSingleNode("./TimeDeleted").InnerText
                If Not _TxnDeletedRet.SelectSingleNode("./RefNumber") Is Nothing Then _
                .RefNumber = _TxnDeletedRet.SelectSingleNode("./RefNumber").InnerText

            End With
            ' An exception on one node skips only that node; the caller's loop continues with the
            ' next one.
            _TxnDeletedRetList.Add(oTxnDeletedRet) 'add to List collection class
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gAppName, False)
            NewError("ListDeletedRet", "WalkListDeletedRet", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds and sends the changed-since query for one table, leaving the raw reply in gResponse.
    ''' If an exception occurs before the send, gResponse still holds the previous table's response.
    ''' </summary>
    Public Sub SendRequestToQB_RefreshOperation(_tableName As String, _tableNameEnum As qbTableName)
        Try

            Dim ownerID As String = ""
            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")
            If gTable.IsTxn = True Then 'most transaction can filter Modified date
                ' Transaction queries use the TransactionModified filter; every other transaction
                ' table uses Modified. Both always send a start date, even when gLatestDatetime is
                ' DateTime.MinValue.
                If gTable.TableNameEnumValue = qbTableName.Transaction Then 'we will filter by TransactionModified Filter(special case)
                    gXmlBuilder.AddDateFilter("TransactionModified", gXmlBuilder.QBFormatDateTime(Date.Parse(gLatestDatetime)), gXmlBuilder.QBFormatDateTime(Date.Now), qbDateMacro.NoDateFilter)
                Else 'other transaction
                    gXmlBuilder.AddDateFilter("Modified", gXmlBuilder.QBFormatDateTime(Date.Parse(gLatestDatetime)), gXmlBuilder.QBFormatDateTime(Date.Now), qbDateMacro.NoDateFilter)
                End If
                If gTable.HasLineItems Then gXmlBuilder.CreateElement("IncludeLineItems", "1") ' need to find the lines too
                If gTable.HasLinkedTxns Then gXmlBuilder.CreateElement("IncludeLinkedTxns", "1") ' need to find the lines too
            Else 'process the others here
                ' The listed tables get no ActiveStatus and no modified-date range, so every call
                ' returns all of their rows.
                If gTable.TableNameEnumValue <> qbTableName.Budget And gTable.TableNameEnumValue <> qbTableName.PayrollItemWage _
                    And gTable.TableNameEnumValue <> qbTableName.JobTypeAdd And gTable.TableNameEnumValue <> qbTableName.ItemReceiptLineAdd And gTable.TableNameEnumValue <> qbTableName.SalesReceiptLineAdd _
               And gTable.TableNameEnumValue <> qbTableName.SalesOrderLineAdd And gTable.TableNameEnumValue <> qbTableName.InvoiceLineAdd _
               And gTable.TableNameEnumValue <> qbTableName.EstimateLineAdd Then
                    gXmlBuilder.CreateElement("ActiveStatus", "All")  'some tables do not have this option
                    ' With no previous sync time the start date is left out, so the query returns
                    ' the full history up to now.
                    If gLatestDatetime <> DateTime.MinValue Then gXmlBuilder.CreateElement("FromModifiedDate", gXmlBuilder.QBFormatDateTime(gLatestDatetime))
                    gXmlBuilder.CreateElement("ToModifiedDate", gXmlBuilder.QBFormatDateTime(Date.Now))
                End If
            End If
            If gTable.HasDataExts Then
                gXmlBuilder.CreateElement("OwnerID", "0") 'this will get extend data for all extensions we created
            End If
            ' The closing name must match the one opened above, or the request is malformed.
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")

            gResponse = gXmlBuilder.NewSendRequest

        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request. Table: " & _tableName & ex.Message, gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_RefreshOperation", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Asks for list records deleted between the last sync time and now. _tableName is sent as the
    ''' ListDelType value, so it must be a type name QuickBooks accepts.
    ''' </summary>
    Public Sub SendRequestToQB_ListDeletedQuery(_tableName As String, _tableNameEnum As qbTableName)
        Try
            Dim ownerID As String = ""
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly("ListDeletedQueryRq", "", "", "")
            gXmlBuilder.CreateElement("ListDelType", _tableName)
            gXmlBuilder.OpenAggregateOnly("DeletedDateRangeFilter", "", "", "")
            gXmlBuilder.CreateElement("FromDeletedDate", gXmlBuilder.QBFormatDateTime(gLatestDatetime))
            gXmlBuilder.CreateElement("ToDeletedDate", gXmlBuilder.QBFormatDateTime(Date.Now))
            gXmlBuilder.EndAggregate("DeletedDateRangeFilter")
            gXmlBuilder.EndAggregate("ListDeletedQueryRq")
            gResponse = gXmlBuilder.NewSendRequest

        Catch ex As Exception
            glog.LogEntry(gError, "SendRequestToQB_ListDeletedQuery. Table: " & _tableName & ex.Message, gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_ListDeletedQuery", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Same as the list version, but for transactions. The reply is read by
    ''' WalkTxnDeletedRetQueryRs.
    ''' </summary>
    Public Sub SendRequestToQB_TxnDeletedQuery(_tableName As String, _tableNameEnum As qbTableName)
        Try
            Dim ownerID As String = ""
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly("TxnDeletedQueryRq", "", "", "")
            gXmlBuilder.CreateElement("TxnDelType", _tableName)
            gXmlBuilder.OpenAggregateOnly("DeletedDateRangeFilter", "", "", "")
            gXmlBuilder.CreateElement("FromDeletedDate", gXmlBuilder.QBFormatDateTime(gLatestDatetime))
            gXmlBuilder.CreateElement("ToDeletedDate", gXmlBuilder.QBFormatDateTime(Date.Now))
            gXmlBuilder.EndAggregate("DeletedDateRangeFilter")
            gXmlBuilder.EndAggregate("TxnDeletedQueryRq")
            gResponse = gXmlBuilder.NewSendRequest
        Catch ex As Exception
            glog.LogEntry(gError, "SendRequestToQB_TxnDeletedQuery. Table: " & _tableName & ex.Message, gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_TxnDeletedQuery", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the request and response to the table's populate trace file when
    ''' SaveXmlRsPopulateTask is on. An empty _response falls back to gResponse.
    ''' </summary>
    Public Sub TracePopulateSave(_tableNameQB As String, Optional _response As String = "") 'save the response file from the populate
        Try
            If gCancel = True Then Exit Sub
            Dim _responseFile As String = ""
            If _response <> "" Then
                _responseFile = _response
            Else
                _responseFile = gResponse
            End If

            If gConfig.SaveXmlRsPopulateTask = True Then
                Dim path As String = appDataPath & "\" & gCompanyAppName & "\" & gAppName & "\Log Files\" & _tableNameQB & "_Populate_Response.txt"
                ' The file is cleared only when appending is off and the table differs from the
                ' last one traced by any trace method. Repeated calls for the same table therefore
                ' keep adding to one file.
                If gConfig.AppendXmlResponseOnFile = False And gTableNameTracing <> _tableNameQB Then ' only one rq and rs per table 
                    If File.Exists(path) Then File.Delete(path) 'if file exist delete it. New one will be create next line
                End If
                gTableNameTracing = _tableNameQB
                File.AppendAllText(path, "Rq: " & gXmlBuilder.GetXmlRequest & " " & "Rs: " & _responseFile)  'append to file each time we get data

                Dim log As New FileInfo(path)  'Check size of log file
                ' Size check example: a 2,000,480 byte file gives 20, and the file is rotated only
                ' when this is greater than MaxKB.
                Dim fileSize = log.Length / 100024
                Dim result As Integer = fileSize.CompareTo(MaxKB)
                If result > 0 Then 'save of file to prevent system lock up
                    ' RenameFile takes a bare name, so the rotated file stays in Log Files, with
                    ' no extension. The next append starts a new file at the original path.
                    My.Computer.FileSystem.RenameFile(path, _tableNameQB & "_Trace_" & gTraceFileCount.ToString & "_" & DateTime.Now.Month.ToString & "_" & DateTime.Now.Day.ToString & "_" & DateTime.Now.Year.ToString & "_" & DateTime.Now.Hour.ToString & "_" & DateTime.Now.Minute.ToString & "_" & DateTime.Now.Second.ToString)
                    ' The counter is shared by every table and trace kind, so rotated names stay
                    ' distinct even within the same second.
                    gTraceFileCount = gTraceFileCount + 1
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error saving populate trace response. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "TracePopulateSave", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Gated by SaveXmlRsQuickBooksReport, but it writes to the same _Populate_Response.txt file as
    ''' TracePopulateSave, so both traces interleave in one file.
    ''' </summary>
    Public Sub TraceQuickBooksRefreshSave(_tableNameQB As String, Optional _section As String = "") 'save the response file from the populate
        Try
            If gCancel = True Then Exit Sub


            If gConfig.SaveXmlRsQuickBooksReport = True Then
                Dim path As String = appDataPath & "\" & gCompanyAppName & "\" & gAppName & "\Log Files\" & _tableNameQB & "_Populate_Response.txt"
                If gConfig.AppendXmlResponseOnFile = False And gTableNameTracing <> _tableNameQB Then ' only one rq and rs per table 
                    If File.Exists(path) Then File.Delete(path) 'if file exist delete it. New one will be create next line
                End If
                gTableNameTracing = _tableNameQB
                File.AppendAllText(path, "Rq: " & gXmlBuilder.GetXmlRequest & " " & "Rs: " & gResponse)  'append to file each time we get data

                Dim log As New FileInfo(path)  'Check size of log file
                Dim fileSize = log.Length / 100024
                Dim result As Integer = fileSize.CompareTo(MaxKB)
                If result > 0 Then 'save of file to prevent system lock up
                    My.Computer.FileSystem.RenameFile(path, _tableNameQB & "_Trace_" & gTraceFileCount.ToString & "_" & DateTime.Now.Month.ToString & "_" & DateTime.Now.Day.ToString & "_" & DateTime.Now.Year.ToString & "_" & DateTime.Now.Hour.ToString & "_" & DateTime.Now.Minute.ToString & "_" & DateTime.Now.Second.ToString)
                    gTraceFileCount = gTraceFileCount + 1
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error saving populate trace response. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "TracePopulateSave", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other trace methods, this one checks no config flag; it always writes unless
    ''' processing is cancelled.
    ''' </summary>
    Public Sub TraceErrorSave(_tableNameQB As String, Optional _responseError As String = "") 'save the response file from the populate with an error
        Try
            If gCancel = True Then Exit Sub
            Dim responseError As String = ""
            If _responseError <> "" Then
                responseError = _responseError
            Else
                responseError = gResponse
            End If
            Dim path As String = appDataPath & "\" & gCompanyAppName & "\" & gAppName & "\Log Files\" & _tableNameQB & "_ErrorResponse.txt"
            If gConfig.AppendXmlResponseOnFile = False And gTableNameTracing <> _tableNameQB Then ' only one rq and rs per table 
                If File.Exists(path) Then File.Delete(path) 'if file exist delete it. New one will be create next line
            End If
            gTableNameTracing = _tableNameQB
            File.AppendAllText(path, "Rq: " & gXmlBuilder.GetXmlRequest & " " & "Rs: " & responseError)  'append to file each time we get data

            Dim log As New FileInfo(path)
            Dim fileSize = log.Length / 100024
            Dim result As Integer = fileSize.CompareTo(MaxKB)
            If result > 0 Then 'save of file to prevent system lock up
                My.Computer.FileSystem.RenameFile(path, _tableNameQB & "_Trace_" & gTraceFileCount.ToString & "_" & DateTime.Now.Month.ToString & "_" & DateTime.Now.Day.ToString & "_" & DateTime.Now.Year.ToString & "_" & DateTime.Now.Hour.ToString & "_" & DateTime.Now.Minute.ToString & "_" & DateTime.Now.Second.ToString)
                gTraceFileCount = gTraceFileCount + 1
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error saving populate error trace response. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "TraceErrorSave", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Gated by SaveXmlRsRefreshTask; writes to _Refresh_Response.txt.
    ''' </summary>
    Public Sub TraceRefreshSave(_tableNameQB As String) 'save the QuickBooks report Document as a standard XMLDocument
        Try
            If gCancel = True Then Exit Sub 'if we cancel processing
            If gConfig.SaveXmlRsRefreshTask = True Then

                Dim path As String = appDataPath & "\" & gCompanyAppName & "\" & gAppName & "\Log Files\" & _tableNameQB & "_Refresh_Response.txt"
                If gConfig.AppendXmlResponseOnFile = False And gTableNameTracing <> _tableNameQB Then ' only one rq and rs per table 
                    If File.Exists(path) Then File.Delete(path) 'if file exist delete it. New one will be create next line
                End If
                gTableNameTracing = _tableNameQB

                File.AppendAllText(path, "Rq: " & gXmlBuilder.GetXmlRequest & " " & "Rs: " & gResponse)  'append to file each time we get data

                Dim log As New FileInfo(path)
                Dim fileSize = log.Length / 100024
                Dim result As Integer = fileSize.CompareTo(MaxKB)
                If result > 0 Then 'save old file to prevent system lock up
                    My.Computer.FileSystem.RenameFile(path, _tableNameQB & "_Trace_" & gTraceFileCount.ToString & "_" & DateTime.Now.Month.ToString & "_" & DateTime.Now.Day.ToString & "_" & DateTime.Now.Year.ToString & "_" & DateTime.Now.Hour.ToString & "_" & DateTime.Now.Minute.ToString & "_" & DateTime.Now.Second.ToString)
                    gTraceFileCount = gTraceFileCount + 1
                End If

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error saving refresh trace. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "TraceRefreshSave", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Dumps every request and response pair collected in gRequestXmlList and gResponseXmlList, one
    ''' "Item1-&gt;Item2" line each, after the current builder request.
    ''' </summary>
    Public Sub TraceUpdateSave(_tableNameQB As String) 'save the request and response from an update to QuickBooks method Documents as a standard XMLDocument
        Try
            If gCancel = True Then Exit Sub 'if we cancel processing
            If gConfig.SaveXmlRsUpdateTask = True Then
                Dim requestString As String = "rq:" & Environment.NewLine
                Dim responseString As String = "rs:" & Environment.NewLine
                ' The tuples are copied into arrays before the loops, so the loops read a fixed
                ' snapshot of the lists.
                Dim copyRequestXmlList As String()() = gRequestXmlList.Select(Function(x) {x.Item1, x.Item2}).ToArray
                For Each item As String() In copyRequestXmlList
                    requestString &= item(0) & "->" & item(1) & Environment.NewLine
                Next
                Dim copyResponseXmlList As String()() = gResponseXmlList.Select(Function(x) {x.Item1, x.Item2}).ToArray
                For Each item As String() In copyResponseXmlList
                    responseString &= item(0) & "->" & item(1) & Environment.NewLine
                Next
                Dim fileDescription As String = requestString & Environment.NewLine & responseString
                Dim path As String = appDataPath & "\" & gCompanyAppName & "\" & gAppName & "\Log Files\" & _tableNameQB & "_UpdateRqRs.txt"
                If gConfig.AppendXmlResponseOnFile = False And gTableNameTracing <> _tableNameQB Then ' only one rq and rs per table 
                    If File.Exists(path) Then File.Delete(path) 'if file exist delete it. New one will be create next line
                End If
                gTableNameTracing = _tableNameQB
                File.AppendAllText(path, "Rq: " & gXmlBuilder.GetXmlRequest & " " & "Rs: " & fileDescription)  'append to file each time we get data
                Dim log As New FileInfo(path)
                ' The divisor here differs from the other trace methods: a 5,000,000 byte file
                ' gives 50 before the comparison with MaxKB.
                Dim fileSize = log.Length / 100000
                Dim result As Double = fileSize.CompareTo(MaxKB)
                If result > 0 Then 'save old file to prevent system lock up
                    My.Computer.FileSystem.RenameFile(path, _tableNameQB & "_Trace_" & gTraceFileCount.ToString & "_" & DateTime.Now.Month.ToString & "_" & DateTime.Now.Day.ToString & "_" & DateTime.Now.Year.ToString & "_" & DateTime.Now.Hour.ToString & "_" & DateTime.Now.Minute.ToString & "_" & DateTime.Now.Second.ToString)
                    gTraceFileCount = gTraceFileCount + 1
                End If


            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error saving the trace of update to QuickBooks method. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "TraceUpdateSave", ex.Message, "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Checks the first reply of a block load before its table is cleared. False, with a log entry,
    ''' when the reply is empty or its status is not 0, so the table is left as it was.
    ''' </summary>
    Public Function FirstReplyIsGood(tableNameQB As String) As Boolean
        If gResponse = "" Then
            glog.LogEntry(gError, tableNameQB & ": " & gStatusMessage, gMyName, False)
            Return False
        End If
        GetAttributes(tableNameQB)
        If gStatusCode <> "0" Then
            glog.LogEntry(gError, "Error Populating Block " & tableNameQB & "  Table. " & gStatusMessage, gMyName, False)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Waits, before a threaded load clears its table, until the reader has parsed its first block.
    ''' A cancel stops the reader. False when the load was cancelled or the reader ended with
    ''' nothing parsed; the caller then leaves the table as it was.
    ''' </summary>
    Public Function FirstBlockParsed(reader As Threading.Thread, parsedCount As Func(Of Integer), tableNameQB As String) As Boolean
        Do While parsedCount() = 0 AndAlso reader.IsAlive
            If gCancel Then
                reader.Abort()
                Return False
            End If
            Threading.Thread.Sleep(10)
        Loop
        If parsedCount() = 0 Then
            glog.LogEntry(gError, "Populate Block MultiThreat " & tableNameQB & "  Table. No records received from QuickBooks.", gMyName, False)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes gAppendData into the LSData column of the synced table for the configured database.
    ''' "del" skips every database type, and an empty value is skipped inside each handler.
    ''' </summary>
    Public Sub AppendStartQuery(_tableName As String)
        Try
            If gAppendData = "del" Then Exit Sub 'this is a special case

            ' Azure shares the SQL Server path; any other DbType does nothing.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AppendStartQueryAccess(_tableName)
                Case DatabaseType.SQLServer
                    AppendStartQuerySql(_tableName)
                Case DatabaseType.Azure
                    AppendStartQuerySql(_tableName)
                Case DatabaseType.MySQL
                    AppendStartQueryMySql(_tableName)
                Case DatabaseType.Oracle
                    AppendStartQueryOracle(_tableName)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQuery", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The UPDATE has no WHERE, so every row in the table gets the same LSData value.
    ''' </summary>
    Private Sub AppendStartQuerySql(_tableName As String)
        Try
            If gAppendData = "" Then Exit Sub
            ' The table name is concatenated into the SQL, so names containing spaces or
            ' punctuation are skipped silently, with no log entry.
            If Not Regex.IsMatch(_tableName, "^\w+$") Then Exit Sub 'table name must be a plain identifier
            ' check and transaction are reserved words in SQL Server, so the brackets are required
            ' for the UPDATE to parse.
            If _tableName = "check" Then _tableName = "[check]" 'must add brackets around exception
            If _tableName = "transaction" Then _tableName = "[transaction]" 'must add brackets around exception
            Dim intAffected As Integer = 0 'records affected
            Dim strupdate As String = "UPDATE " & _tableName & " Set LSData=@LSData" 'check that we have Data column for this table
            commandSQL = New SqlCommand(strupdate, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = strupdate
                .Parameters.Clear() 'delete any previous values      
                .Parameters.AddWithValue("@LSData", gAppendData)  'new value added
            End With

            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQuerySql", ex.Message, "", Nothing)
        End Try
    End Sub
    Private Sub AppendStartQueryOracle(_tableName As String)
        Try
            If gAppendData = "" Then Exit Sub
            If Not Regex.IsMatch(_tableName, "^\w+$") Then Exit Sub 'table name must be a plain identifier
            ' In Oracle the check table is named checks, and no bracketing is done.
            If _tableName = "check" Then _tableName = "checks"
            Dim intAffected As Integer = 0 'records affected
            ' Oracle binds with a ":" prefix, and the parameter is added without it.
            Dim strupdate As String = "UPDATE " & _tableName & " Set LSData=:LSData" 'check that we have Data column for this table
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(strupdate, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = strupdate
                .Parameters.Clear() 'delete any previous values      
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", gAppendData)) 'new value added
            End With

            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryOracle", ex.Message, "", Nothing)
        End Try
    End Sub
    Private Sub AppendStartQueryMySql(_tableName As String)
        Try
            If gAppendData = "" Then Exit Sub
            If Not Regex.IsMatch(_tableName, "^\w+$") Then Exit Sub 'table name must be a plain identifier
            If _tableName = "check" Then _tableName = "`check`" 'check is a reserved word in MySQL
            Dim intAffected As Integer = 0 'records affected
            Dim strupdate As String = "UPDATE " & _tableName & " Set LSData=@LSData" 'check that we have Data column for this table
            ' The command is kept in a module-level variable and replaced on each call.
            commandMySQL = New MySqlCommand(strupdate, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = strupdate
                .Parameters.Clear() 'delete any previous values      
                .Parameters.AddWithValue("@LSData", gAppendData)  'new value added
            End With

            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryMySql", ex.Message, "", Nothing)
        End Try
    End Sub
    Private Sub AppendStartQueryAccess(_tableName As String)
        Try
            If gAppendData = "" Then Exit Sub
            If Not Regex.IsMatch(_tableName, "^\w+$") Then Exit Sub 'table name must be a plain identifier
            Dim intAffected As Integer = 0 'records affected
            ' OleDb parameters are matched by position, not by name, so the single parameter binds
            ' to the single placeholder.
            Dim strupdate As String = "UPDATE " & _tableName & " Set LSData=@LSData" 'check that we have Data column for this table
            commandAccess = New OleDb.OleDbCommand(strupdate, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = strupdate
                .Parameters.Clear() 'delete any previous values      
                .Parameters.AddWithValue("@LSData", gAppendData)  'new value added
            End With

            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryAccess", ex.Message, "", Nothing)
        End Try
    End Sub

End Module
