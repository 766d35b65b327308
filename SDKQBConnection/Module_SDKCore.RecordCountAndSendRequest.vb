' Builds qbXML query, add, modify and delete requests for a QuickBooks table, sends them through a
' shared XMLBLDR, and reads the status and iterator attributes of each reply into module-level
' globals; it also rewrites a table's DataExt rows in Oracle. A paged read calls
' GetRecordAndDataStart with _startData True, and GetRecordCountAttributes parses the reply. Later
' calls pass _startData False with the saved gIteratorID until gIteratorRemainingCount reaches
' zero. Every sender replaces gXmlBuilder and writes gResponse, and most also replace gTable.
' Errors are logged and recorded with NewError rather than thrown, so callers check gResponse,
' gResponseQBError and gStatusCode. Because all of this lives in shared globals, one request must
' be built, sent and parsed before the next begins.
Imports Enumerations
Imports System.Xml
Imports SDKDatabase
Imports Oracle.ManagedDataAccess.Client

Partial Public Module Module_SDKCore
#Region "Global_Variables"

#End Region
#Region "GeneralSubs"


    ''' <summary>
    ''' Replaces the stored DataExt rows of one parent. It first deletes every row in _tableNameDB
    ''' whose PARENT_IDKEY matches, then inserts each list item in order with SeqNum 1, 2, 3 and so
    ''' on. A list of three items yields SeqNum 1 to 3, and an empty list just clears the parent's
    ''' rows. The table name is concatenated into the SQL text, while all values go through bind
    ''' parameters.
    ''' </summary>
    Private Sub DataExtDefPopulateOracle(ByVal _tableNameDB As String, _PARENT_IDKEY As String, _tempDataExtRetList As List(Of DataExtRet))
        Try
            Dim deleteCommand As String = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=:PARENT_IDKEY"
            commandOracle = New OracleCommand(deleteCommand, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = deleteCommand
                .Parameters.Clear()
                .Parameters.Add(New OracleParameter("PARENT_IDKEY", _PARENT_IDKEY))
            End With
            ' The delete runs before any insert, so rerunning the method for the same parent does
            ' not leave rows from an earlier run alongside the new ones.
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
            Dim sequence As Integer = 1
            For Each _dataExtRet As DataExtRet In _tempDataExtRetList
                ' OwnerID, name, type, value and parent key come from each DataExtRet itself; only
                ' SeqNum is generated here.
                Dim insertCommand As String = "INSERT INTO " & _tableNameDB & " (OwnerID,DataExtName,DataExtType,DataExtValue,PARENT_IDKEY,SeqNum) VALUES (:OwnerID,:DataExtName,:DataExtType,:DataExtValue,:PARENT_IDKEY,:SeqNum)"
                commandOracle = New OracleCommand(insertCommand, oConnOracle)
                With commandOracle
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = insertCommand
                    .Parameters.Clear()
                    .Parameters.Add(New OracleParameter("OwnerID", _dataExtRet.OwnerID))
                    .Parameters.Add(New OracleParameter("DataExtName", _dataExtRet.DataExtName))
                    .Parameters.Add(New OracleParameter("DataExtType", _dataExtRet.DataExtType))
                    .Parameters.Add(New OracleParameter("DataExtValue", _dataExtRet.DataExtValue))
                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", _dataExtRet.PARENT_IDKEY))
                    .Parameters.Add(New OracleParameter("SeqNum", sequence))
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
                ' sequence starts at 1 and advances only after a row is inserted, so an exception
                ' stops the loop and leaves any rows inserted before it in place.
                sequence += 1
            Next

        Catch ex As Exception
            ' commandOracle is module-level, so it may still hold the command that failed;
            ' disposing it here covers the path that skipped the Dispose in the Try block. The
            ' error is logged and reported but not rethrown, so the caller carries on.
            If commandOracle IsNot Nothing Then commandOracle.Dispose()
            glog.LogEntry(gError, "Error populating DataExtDef. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError("ModuleDLL", "DataExtDefPopulateOracle", ex.Message, "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Asks QuickBooks only for the metadata of a query on _tableName, so the reply carries counts
    ''' and status rather than records. It then parses the reply's attributes into the status and
    ''' iterator globals. It applies the same date and ActiveStatus filters that
    ''' GetRecordAndDataStart uses.
    ''' </summary>
    Public Sub GetRecordCount(ByVal _tableName As String, _tableNameEnum As qbTableName)
        Try
            ' A cancelled run sends nothing and leaves gResponse and the status globals as they
            ' were.
            If gCancel Then
                Exit Sub
            End If

            Dim txnType As String = ""

            ' gTable is set before the XML is built because the IsTxn and enum checks below read
            ' this table's settings.
            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            ' The query opens with MetaDataOnly and Start in the slots where GetRecordAndDataStart
            ' passes MetaDataAndResponseData and either Start or Continue with an iterator ID.
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataOnly", "Start", "")
            ' 2147483647 is Integer.MaxValue, so the request is not limited to a page size.
            gXmlBuilder.CreateElement("MaxReturned", "2147483647")

            ' Transaction tables are filtered by transaction date unless the task's macro is
            ' qbDateMacroAll. The Transaction table names its filter "Transaction", while every
            ' other transaction table uses "Txn". With NoDateFilter, the task's own FromDate and
            ' ToDate are sent with macro 0; otherwise the macro value itself is sent with empty
            ' dates.
            If gTable.IsTxn Then
                If gTask.DateMacro <> qbDateMacro.qbDateMacroAll Then
                    If gTable.TableNameEnumValue = qbTableName.Transaction Then
                        txnType = "Transaction"
                    Else
                        txnType = "Txn"
                    End If
                    If gTask.DateMacro = qbDateMacro.NoDateFilter Then
                        gXmlBuilder.AddDateFilter(txnType, gTask.FromDate, gTask.ToDate, 0)
                    Else
                        gXmlBuilder.AddDateFilter(txnType, "", "", gTask.DateMacro)
                    End If
                End If
            Else
                'GeneralNameTables/DataExtTables Do Not Have ActiveStatus or ModifiedDate
                If gTable.TableNameEnumValue <> qbTableName.qbBadDebt And
                gTable.TableNameEnumValue <> qbTableName.qbCheckingSavings And
                gTable.TableNameEnumValue <> qbTableName.qbTerms And
                gTable.TableNameEnumValue <> qbTableName.qbCreditCard And
                gTable.TableNameEnumValue <> qbTableName.Class_ And
                gTable.TableNameEnumValue <> qbTableName.OtherName Then
                    ' Tables outside the exclusion list above get ActiveStatus All, so records are
                    ' requested whatever their active state.
                    gXmlBuilder.CreateElement("ActiveStatus", "All")

                    'Entity/ListDel Do Not Have FromModifiedDate or ToModifiedDate
                    If gTable.TableNameEnumValue <> qbTableName.qbListDel Then
                        If gTask.DateMacro = qbDateMacro.NoDateFilter Then
                            ' Modified-date bounds are sent only when the task uses explicit
                            ' dates. Each bound is skipped when blank or equal to
                            ' "0001-01-01T00:00:00", the text form of DateTime.MinValue, so one
                            ' bound can be sent without the other.
                            If gTask.FromDate <> "" And gTask.FromDate <> "0001-01-01T00:00:00" Then gXmlBuilder.CreateElement("FromModifiedDate", gTask.FromDate)
                            If gTask.ToDate <> "" And gTask.ToDate <> "0001-01-01T00:00:00" Then gXmlBuilder.CreateElement("ToModifiedDate", gTask.ToDate)
                        End If
                    End If
                End If
            End If

            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            ' NewSendRequest returns the raw reply. An empty string means there is nothing to
            ' parse, and the attribute globals then keep their earlier values.
            gResponse = gXmlBuilder.NewSendRequest()
            If gResponse <> "" Then GetRecordCountAttributes(_tableName)
        Catch ex As Exception
            ' On failure gResponse is cleared and gResponseQBError holds the message; that is how
            ' callers see the request did not go through.
            glog.LogEntry(gError, "Error getting record count from QuickBooks request. Table: " & _tableName & ex.Message, gMyName, False)
            NewError(_tableName, "GetRecordCount", ex.Message, "", Nothing)
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Counts a table's records with no date or status filters and no iterator, then parses the
    ''' reply with the FullPopulate attribute reader, which does not read the iterator attributes.
    ''' </summary>
    Public Sub GetRecordCountFullPopulateTables(ByVal _tableName As String, _tableNameEnum As qbTableName)
        Try
            If gCancel Then
                Exit Sub
            End If

            Dim txnType As String = ""

            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataOnly", "", "")
            ' The Terms query is sent without MaxReturned; every other table asks for up to
            ' Integer.MaxValue records.
            If _tableNameEnum <> qbTableName.qbTerms Then
                gXmlBuilder.CreateElement("MaxReturned", "2147483647")
            End If
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
            If gResponse <> "" Then GetRecordCountAttributesFullPopulateTables(_tableName)
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record count from QuickBooks request. Table: " & _tableName & ex.Message, gMyName, False)
            NewError(_tableName, "GetRecordCount", ex.Message, "", Nothing)
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub
    ''' <summary>
    ''' Sends one page of a paged query. With _startData True it starts a new iterator; otherwise it
    ''' continues the iterator given by _IteratorID. Each page asks for at most
    ''' gTask.AmountRecordsPerQuery records. After a reply, GetRecordCountAttributes stores the
    ''' gIteratorID and gIteratorRemainingCount the next call needs, and the records stay in
    ''' gResponse for the caller to read.
    ''' </summary>
    Public Sub GetRecordAndDataStart(ByVal _tableName As String, _tableNameEnum As qbTableName, _startData As Boolean, Optional _IteratorID As String = "")
        Try
            If gCancel Then
                Exit Sub
            End If

            'When Not _startData then it requires iteratorRemainingCount greater than 0.
            If Not _startData Then
                ' A continuation is skipped when gIteratorRemainingCount parses to zero or less.
                ' For example "0" ends the paging, while a value that does not parse as an
                ' integer, such as an empty string, lets the request go ahead.
                Dim tempCount As Integer = 0
                If Integer.TryParse(gIteratorRemainingCount, tempCount) Then
                    If tempCount <= 0 Then
                        Exit Sub
                    End If
                End If
            End If

            Dim txnType As String = ""

            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            If _startData Then
                gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataAndResponseData", "Start", "")
            Else
                gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataAndResponseData", "Continue", _IteratorID)
            End If
            ' Unlike the count methods, the page size comes from the task instead of
            ' Integer.MaxValue.
            gXmlBuilder.CreateElement("MaxReturned", gTask.AmountRecordsPerQuery)

            If gTable.IsTxn Then
                If gTask.DateMacro <> qbDateMacro.qbDateMacroAll Then
                    If gTable.TableNameEnumValue = qbTableName.Transaction Then
                        txnType = "Transaction"
                    Else
                        txnType = "Txn"
                    End If
                    If gTask.DateMacro = qbDateMacro.NoDateFilter Then
                        gXmlBuilder.AddDateFilter(txnType, gTask.FromDate, gTask.ToDate, 0)
                    Else
                        gXmlBuilder.AddDateFilter(txnType, "", "", gTask.DateMacro)
                    End If
                End If
                ' Line items and linked transactions are requested only for tables flagged for
                ' them.
                If gTable.HasLineItems Then gXmlBuilder.CreateElement("IncludeLineItems", "1")
                If gTable.HasLinkedTxns Then gXmlBuilder.CreateElement("IncludeLinkedTxns", "1")
            Else
                'GeneralNameTables/DataExtTables Do Not Have ActiveStatus or ModifiedDate
                If gTable.TableNameEnumValue <> qbTableName.qbBadDebt And
                gTable.TableNameEnumValue <> qbTableName.qbCheckingSavings And
                gTable.TableNameEnumValue <> qbTableName.qbTerms And
                gTable.TableNameEnumValue <> qbTableName.qbCreditCard And
                gTable.TableNameEnumValue <> qbTableName.Class_ And
                gTable.TableNameEnumValue <> qbTableName.OtherName Then
                    gXmlBuilder.CreateElement("ActiveStatus", "All")

                    'Entity/ListDel Do Not Have FromModifiedDate or ToModifiedDate
                    If gTable.TableNameEnumValue <> qbTableName.qbListDel Then
                        If gTask.DateMacro = qbDateMacro.NoDateFilter Then
                            If gTask.FromDate <> "" And gTask.FromDate <> "0001-01-01T00:00:00" Then gXmlBuilder.CreateElement("FromModifiedDate", gTask.FromDate)
                            If gTask.ToDate <> "" And gTask.ToDate <> "0001-01-01T00:00:00" Then gXmlBuilder.CreateElement("ToModifiedDate", gTask.ToDate)
                        End If
                    End If
                End If
            End If

            ' OwnerID 0 is added for tables flagged HasDataExts. The builder appends elements in
            ' call order, so moving this call changes where the element sits in the request.
            If gTable.HasDataExts Then gXmlBuilder.CreateElement("OwnerID", "0")

            If gTable.TableNameEnumValue = qbTableName.Currency Then
                With gXmlBuilder
                    ' Currency replies are limited to ListID, FullName and Name, so each Currency
                    ' record carries only these three fields.
                    .CreateElement("IncludeRetElement", "ListID")
                    .CreateElement("IncludeRetElement", "FullName")
                    .CreateElement("IncludeRetElement", "Name")
                End With
            End If

            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
            If gResponse <> "" Then GetRecordCountAttributes(_tableName)
        Catch ex As Exception
            ' A thread abort or a cancelled run exits quietly. Nothing is logged, and gResponse
            ' and gResponseQBError are not touched, so the caller sees whatever those globals last
            ' held.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "Error getting record count from QuickBooks request. Table: " & _tableName & ex.Message, gMyName, False)
            NewError(_tableName, "GetRecordAndDataStart", ex.Message, "", Nothing)
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Reads the status and iterator attributes of the single &lt;table&gt;QueryRs element in
    ''' gResponse into shared globals. All six values are read only when the element has more than
    ''' five attributes; with fewer, only gIteratorID is cleared. With zero or several matching
    ''' elements nothing changes. A missing named attribute makes GetNamedItem return Nothing, and
    ''' the resulting exception, like XML that fails to load, is caught and turns into gStatusCode
    ''' -1.
    ''' </summary>
    Public Sub GetRecordCountAttributes(_tableNameQB As String)
        Try
            Dim xmlDOMResponse As XmlDocument = New XmlDocument
            xmlDOMResponse.LoadXml(gResponse)
            Dim xmlNodeList As XmlNodeList
            If xmlDOMResponse.GetElementsByTagName(_tableNameQB & "QueryRs") IsNot Nothing Then
                xmlNodeList = xmlDOMResponse.GetElementsByTagName(_tableNameQB & "QueryRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If
            'Response Node
            If xmlNodeList.Count = 1 Then
                ' gResponseNode keeps the response element available after this method returns.
                gResponseNode = xmlNodeList.Item(0)
                'Response Attributes
                Dim xmlAttributes As XmlAttributeCollection = gResponseNode.Attributes
                ' More than five means at least six, one for each value read below. A reply
                ' carrying only statusCode, statusSeverity and statusMessage falls to the Else and
                ' leaves the earlier status values in place.
                If xmlAttributes.Count > 5 Then
                    gStatusCode = xmlAttributes.GetNamedItem("statusCode").Value
                    gStatusSeverity = xmlAttributes.GetNamedItem("statusSeverity").Value
                    gStatusMessage = xmlAttributes.GetNamedItem("statusMessage").Value
                    gRetCount = xmlAttributes.GetNamedItem("retCount").Value
                    gIteratorRemainingCount = xmlAttributes.GetNamedItem("iteratorRemainingCount").Value
                    gIteratorID = xmlAttributes.GetNamedItem("iteratorID").Value
                Else
                    gIteratorID = ""
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & _tableNameQB & " attributes. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetRecordCountAttributes", ex.Message, "", Nothing)
            gStatusCode = -1
        End Try
    End Sub
    ''' <summary>
    ''' Parses the reply like GetRecordCountAttributes, but needs only more than three attributes.
    ''' It reads the four values statusCode, statusSeverity, statusMessage and retCount, and leaves
    ''' gIteratorRemainingCount untouched.
    ''' </summary>
    Public Sub GetRecordCountAttributesFullPopulateTables(_tableNameQB As String)
        Try
            Dim xmlDOMResponse As XmlDocument = New XmlDocument
            xmlDOMResponse.LoadXml(gResponse)
            Dim xmlNodeList As XmlNodeList
            If xmlDOMResponse.GetElementsByTagName(_tableNameQB & "QueryRs") IsNot Nothing Then
                xmlNodeList = xmlDOMResponse.GetElementsByTagName(_tableNameQB & "QueryRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If
            'Response Node
            If xmlNodeList.Count = 1 Then
                gResponseNode = xmlNodeList.Item(0)
                'Response Attributes
                Dim xmlAttributes As XmlAttributeCollection = gResponseNode.Attributes
                If xmlAttributes.Count > 3 Then
                    gStatusCode = xmlAttributes.GetNamedItem("statusCode").Value
                    gStatusSeverity = xmlAttributes.GetNamedItem("statusSeverity").Value
                    gStatusMessage = xmlAttributes.GetNamedItem("statusMessage").Value
                    gRetCount = xmlAttributes.GetNamedItem("retCount").Value
                Else
                    gIteratorID = ""
                End If
            End If
            ' When the reply reports zero records, the status message is cleared. If this reply
            ' was not parsed, gRetCount still holds the earlier value and the check applies to
            ' that.
            If gRetCount = "0" Then
                gStatusMessage = ""
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & _tableNameQB & " attributes. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetRecordCountAttributes", ex.Message, "", Nothing)
            gStatusCode = -1
        End Try
    End Sub

#End Region
#Region "BuildXmlFunctions"


    ''' <summary>
    ''' Starts a new add request for one record. A fresh builder holds an open &lt;table&gt;AddRq
    ''' with the given requestID around an open &lt;table&gt;Add. The caller writes the field
    ''' elements, then closes both with BuildXmlTableFooterAddRq. For table Customer and requestID
    ''' 5, the open elements are CustomerAddRq with requestID 5 and CustomerAdd.
    ''' </summary>
    Public Sub BuildXmlTableHeaderAddRq(_tableNameQB As String, _requestID As Integer)
        Try
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregate(_tableNameQB & "AddRq", "requestID", _requestID.ToString())
                .OpenAggregateOnly(_tableNameQB & "Add", "", "", "")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableHeaderAddRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableHeaderAddRq", ex.Message, "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Closes the inner &lt;table&gt;Add and then the outer &lt;table&gt;AddRq, the reverse of the
    ''' order the header opened them. It reuses gXmlBuilder, so BuildXmlTableHeaderAddRq must have
    ''' run first with the same table name.
    ''' </summary>
    Public Sub BuildXmlTableFooterAddRq(_tableNameQB As String)
        Try
            With gXmlBuilder
                .EndAggregate(_tableNameQB & "Add")
                .EndAggregate(_tableNameQB & "AddRq")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableFooterAddRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableFooterAddRq", ex.Message, "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Works like the add header but opens &lt;table&gt;ModRq with the requestID and
    ''' &lt;table&gt;Mod inside it, to be closed by BuildXmlTableFooterModRq.
    ''' </summary>
    Public Sub BuildXmlTableHeaderModRq(_tableNameQB As String, _requestID As Integer)
        Try
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregate(_tableNameQB & "ModRq", "requestID", _requestID.ToString())
                .OpenAggregateOnly(_tableNameQB & "Mod", "", "", "")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableHeaderModRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableHeaderModRq", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Closes &lt;table&gt;Del and then &lt;table&gt;DelRq on the current gXmlBuilder, so both must
    ''' already be open, with the Del element inside the DelRq.
    ''' </summary>
    Public Sub BuildXmlTableFooterDelRq(_tableNameQB As String)
        Try
            With gXmlBuilder
                .EndAggregate(_tableNameQB & "Del")
                .EndAggregate(_tableNameQB & "DelRq")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableFooterDelRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableFooterDelRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the elements opened by BuildXmlTableHeaderModRq, inner first, on the same
    ''' gXmlBuilder.
    ''' </summary>
    Public Sub BuildXmlTableFooterModRq(_tableNameQB As String)
        Try
            With gXmlBuilder
                .EndAggregate(_tableNameQB & "Mod")
                .EndAggregate(_tableNameQB & "ModRq")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableFooterModRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableFooterModRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Queries a list table by ListID and leaves the raw reply in gResponse without parsing it. An
    ''' empty _ListID sends the query with no ID element.
    ''' </summary>
    Public Sub SendRequestToQB_ListID(ByVal _tableName As String, _tableNameEnum As qbTableName, _ListID As String)
        Try
            Dim txnType As String = ""

            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")
            If _ListID <> "" Then gXmlBuilder.CreateElement("ListID", _ListID)
            ' gTable, looked up above from the enum, decides whether OwnerID 0 is added.
            If gTable.HasDataExts Then gXmlBuilder.CreateElement("OwnerID", "0")
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request by ListID. Table: " & _tableName & ex.Message, gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_ListID", ex.Message, "", Nothing)
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub
    ''' <summary>
    ''' Queries a transaction table by TxnID, adding line items, linked transactions and OwnerID as
    ''' the table's flags allow. As with the ListID query, the reply is left unparsed in gResponse.
    ''' </summary>
    Public Sub SendRequestToQB_TxnID(ByVal _tableName As String, _tableNameEnum As qbTableName, _TxnID As String)
        Try
            Dim txnType As String = ""

            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")
            If _TxnID <> "" Then gXmlBuilder.CreateElement("TxnID", _TxnID)
            If gTable.HasLineItems Then gXmlBuilder.CreateElement("IncludeLineItems", "1")
            If gTable.HasLinkedTxns Then gXmlBuilder.CreateElement("IncludeLinkedTxns", "1")
            If gTable.HasDataExts Then gXmlBuilder.CreateElement("OwnerID", "0")
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request by TxnID. Table: " & _tableName & ex.Message, gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_TxnID", ex.Message, "", Nothing)
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Builds a query that repeats _tag once for each value in the list, so values A and B give two
    ''' _tag elements in one query. An empty list sends the query with no such elements. gTable is
    ''' not looked up here, so it keeps whatever table an earlier call set.
    ''' </summary>
    Public Sub SendRequestToQB_WithTag(_tableName As String, _tag As String, _tagValueList As List(Of String))
        Try
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")
            For Each tagValue As String In _tagValueList
                gXmlBuilder.CreateElement(_tag, tagValue)
            Next
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request. Table: " & _tableName & ex.Message, gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_WithTag", ex.Message, "", Nothing)
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Sends one query for the table with no MaxReturned, metadata or iterator settings, and leaves
    ''' the reply in gResponse unparsed. Transaction tables get the same date filter and line-item
    ''' flags as GetRecordAndDataStart.
    ''' </summary>
    Public Sub SendRequestToQB(_tableName As String, _tableNameEnum As qbTableName)
        Try
            Dim txnType As String = ""

            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")

            If gTable.IsTxn Then
                If gTask.DateMacro <> qbDateMacro.qbDateMacroAll Then
                    If gTable.TableNameEnumValue = qbTableName.Transaction Then
                        txnType = "Transaction"
                    Else
                        txnType = "Txn"
                    End If
                    If gTask.DateMacro = qbDateMacro.NoDateFilter Then
                        gXmlBuilder.AddDateFilter(txnType, gTask.FromDate, gTask.ToDate, 0)
                    Else
                        gXmlBuilder.AddDateFilter(txnType, "", "", gTask.DateMacro)
                    End If
                End If
                If gTable.HasLineItems Then gXmlBuilder.CreateElement("IncludeLineItems", "1")
                If gTable.HasLinkedTxns Then gXmlBuilder.CreateElement("IncludeLinkedTxns", "1")
            Else 'Is General Name Table/Data Ext
                'GeneralNameTables/DataExtTables Do Not Have ActiveStatus or ModifiedDate
                If gTable.TableNameEnumValue <> qbTableName.qbBadDebt And
                gTable.TableNameEnumValue <> qbTableName.qbCheckingSavings And
                gTable.TableNameEnumValue <> qbTableName.qbTerms And
                gTable.TableNameEnumValue <> qbTableName.qbCreditCard And
                gTable.TableNameEnumValue <> qbTableName.Class_ And
                gTable.TableNameEnumValue <> qbTableName.OtherName And
                gTable.TableNameEnumValue <> qbTableName.Estimate And
                gTable.TableNameEnumValue <> qbTableName.qbUnit And
                gTable.TableNameEnumValue <> qbTableName.DataExtDef And
                gTable.TableNameEnumValue <> qbTableName.qbList Then

                    ' This list of tables without ActiveStatus is longer than the one in the count
                    ' methods (it adds Estimate, Unit, DataExtDef and List). Like them, it sends
                    ' no modified-date bounds for ListDel.
                    gXmlBuilder.CreateElement("ActiveStatus", "All")

                    ' Both conditions sit in one test here, where the count methods nest them; the
                    ' effect is the same.
                    If gTask.DateMacro = qbDateMacro.NoDateFilter And gTable.TableNameEnumValue <> qbTableName.qbListDel Then
                        If gTask.FromDate <> "" And gTask.FromDate <> "0001-01-01T00:00:00" Then gXmlBuilder.CreateElement("FromModifiedDate", gTask.FromDate)
                        If gTask.ToDate <> "" And gTask.ToDate <> "0001-01-01T00:00:00" Then gXmlBuilder.CreateElement("ToModifiedDate", gTask.ToDate)
                    End If

                End If

            End If

            If gTable.HasDataExts Then gXmlBuilder.CreateElement("OwnerID", "0")
            ' qbList gets no ActiveStatus above. Instead it gets an IncludeListMetaData block with
            ' IncludeMaxCapacity set to 1, written as a nested aggregate inside the query.
            If gTable.TableNameEnumValue = qbTableName.qbList Then
                gXmlBuilder.OpenAggregateOnly("IncludeListMetaData", "", "", "")
                gXmlBuilder.CreateElement("IncludeMaxCapacity", "1")
                gXmlBuilder.EndAggregate("IncludeListMetaData")
            End If
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()

        Catch ex As Exception
            ' As in the other senders, failure clears gResponse and stores the message in
            ' gResponseQBError.
            glog.LogEntry(gError, "Error creating or sending QuickBooks request. Table: " & _tableName & ex.Message, gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB", ex.Message, "", Nothing)
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

#End Region

End Module
