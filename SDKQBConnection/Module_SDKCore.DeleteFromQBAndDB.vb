Imports System
Imports System.Xml
Imports System.Reflection
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.Data
Imports SDKDatabase
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports LSEmailNotification
Imports Enumerations.Extensions
Imports Enumerations
Imports System.Text.RegularExpressions
Imports System.Data.Common

Partial Public Module Module_SDKCore

#Region "Variables & Properties"

    'Variable Controls

    '****ADO.Net connection variables for database connections and commands
    '-----------------------------------------------------------------
    ' *****MS SQL Connection****
    '---------------------------
    '****MS Access Connection****
    '----------------------------
    '****MY SQL Connection****
    '--------------------------
    '****Oracle Connection****
    '-------------------

    Public Sub DeleteTxnRecordFromQB(ByVal _TxnId As String, ByVal _tableNameQB As String)

        ' Sends one TxnDelRq for the transaction type named by _tableNameQB. The outcome is left
        ' in gStatusCode, gStatusSeverity and gStatusMessage. Failures are logged and not
        ' rethrown, and the local database is not touched.
        Try
            ' A fresh builder is created per call. gXmlBuilder is module state, so each request
            ' replaces the last one.
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()

            'Open Query request - TxnID REQUIRED 
            gXmlBuilder.OpenAggregate("TxnDelRq", "requestID", "1")
            ' Only one request goes in the message, so the parser can take the first TxnDelRs in
            ' the reply.
            gXmlBuilder.CreateElement("TxnDelType", _tableNameQB)
            gXmlBuilder.CreateElement("TxnID", _TxnId)
            gXmlBuilder.EndAggregate("TxnDelRq")

            gResponse = gXmlBuilder.NewSendRequest
            ' An empty reply (the request could not be sent) sets the status globals to an error,
            ' so the values left by the previous request are not read as this delete's outcome.
            If gResponse <> "" Then
                GetAttributesFromDeleteTxnRq()
            Else
                gStatusCode = -1
                gStatusSeverity = "Error"
                gStatusMessage = gResponseQBError
            End If
            ' gOperationResult, which a failed delete writes to the row, gets the QuickBooks error
            ' text when there is one, and the severity otherwise.
            If gResponseQBError <> "" Then
                gOperationResult = gResponseQBError
            Else
                gOperationResult = gStatusSeverity
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Table: " & _tableNameQB & ". " & ex.Message, gMyName, False)
            NewError(_tableNameQB, "DeleteTxnRecordFromQB", ex.Message, "")
            gStatusCode = -1
            gStatusSeverity = "Error"
            gStatusMessage = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Sends one ListDelRq for the list type named by _tableNameQB. The result goes to the status
    ''' globals, and failures are logged, not rethrown.
    ''' </summary>
    Public Sub DeleteListRecordFromQB(ByVal _ListId As String, ByVal _tableNameQB As String)

        Try
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()

            'Open Query request - ListID REQUIRED 
            gXmlBuilder.OpenAggregate("ListDelRq", "requestID", "1")
            ' Only one request goes in the message, so the parser reads the first ListDelRs.
            gXmlBuilder.CreateElement("ListDelType", _tableNameQB)
            gXmlBuilder.CreateElement("ListID", _ListId)
            gXmlBuilder.EndAggregate("ListDelRq")

            gResponse = gXmlBuilder.NewSendRequest
            ' An empty reply (the request could not be sent) sets the status globals to an error.
            If gResponse <> "" Then
                GetAttributesFromDeleteListRq()
            Else
                gStatusCode = -1
                gStatusSeverity = "Error"
                gStatusMessage = gResponseQBError
            End If
            ' gOperationResult, which a failed delete writes to the row, gets the QuickBooks error
            ' text when there is one, and the severity otherwise.
            If gResponseQBError <> "" Then
                gOperationResult = gResponseQBError
            Else
                gOperationResult = gStatusSeverity
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Table: " & _tableNameQB & ". " & ex.Message, gMyName, False)
            NewError(_tableNameQB, "DeleteListRecordFromQB", ex.Message, "")
            gStatusCode = -1
            gStatusSeverity = "Error"
            gStatusMessage = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Deletes a custom field definition by its DataExtName. This only sends the request; the
    ''' mirror row is removed by DeleteDataExtDefRecordFromDB.
    ''' </summary>
    Public Sub DeleteDataExtDefRecordFromQB(ByVal _DataExtName As String)

        Try
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()

            'Open Query request - DataExtName REQUIRED 
            gXmlBuilder.OpenAggregate("DataExtDefDelRq", "requestID", "1")
            gXmlBuilder.CreateElement("OwnerID", "0")
            gXmlBuilder.CreateElement("DataExtName", _DataExtName)
            gXmlBuilder.EndAggregate("DataExtDefDelRq")

            gResponse = gXmlBuilder.NewSendRequest
            ' An empty reply (the request could not be sent) sets the status globals to an error.
            If gResponse <> "" Then
                GetAttributesFromDeleteDataExtDefRq()
            Else
                gStatusCode = -1
                gStatusSeverity = "Error"
                gStatusMessage = gResponseQBError
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Table: DataExtDef. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromQB", ex.Message, "")
            gStatusCode = -1
            gStatusSeverity = "Error"
            gStatusMessage = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Reads the status of the first DataExtDefDelRs in gResponse, which must already hold the
    ''' reply.
    ''' </summary>
    Public Sub GetAttributesFromDeleteDataExtDefRq()

        Try
            Dim oXmlDoc As XmlDocument = New XmlDocument()
            oXmlDoc.LoadXml(gResponse)
            Dim oXmlNodeList As XmlNodeList

            If Not oXmlDoc.GetElementsByTagName("DataExtDefDelRs") Is Nothing Then
                'Get the first node in the group
                oXmlNodeList = oXmlDoc.GetElementsByTagName("DataExtDefDelRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If

            'Get the response for the delete only.  
            gResponseNode = oXmlNodeList.Item(0)

            'Get the statuscode, severity and message
            Dim oAttributeCol As XmlAttributeCollection = gResponseNode.Attributes
            ' If the reply has no DataExtDefDelRs, or an attribute is missing, the read throws and
            ' the Catch sets gStatusCode to -1.
            gStatusCode = oAttributeCol.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributeCol.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributeCol.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromDeleteDataExtDefRq", ex.Message, "")
            ' gStatusCode is a String, so -1 is stored as "-1". Callers compare against that text.
            gStatusCode = -1
        End Try

    End Sub

    ''' <summary>
    ''' Reads the status of the first TxnDelRs in gResponse, which must already hold the reply.
    ''' </summary>
    Public Sub GetAttributesFromDeleteTxnRq()

        Try
            Dim oXmlDoc As XmlDocument = New XmlDocument()
            oXmlDoc.LoadXml(gResponse)
            Dim oXmlNodeList As XmlNodeList

            If Not oXmlDoc.GetElementsByTagName("TxnDelRs") Is Nothing Then
                'Get the first node in the group
                oXmlNodeList = oXmlDoc.GetElementsByTagName("TxnDelRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If

            'Get the response for the delete only.  
            gResponseNode = oXmlNodeList.Item(0)

            'Get the statuscode, severity and message
            Dim oAttributeCol As XmlAttributeCollection = gResponseNode.Attributes
            ' If the reply has no TxnDelRs, or an attribute is missing, the read throws and the
            ' Catch sets gStatusCode to -1.
            gStatusCode = oAttributeCol.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributeCol.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributeCol.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromDeleteTxnRq", ex.Message, "")
            gStatusCode = -1
        End Try

    End Sub

    ''' <summary>
    ''' Reads the status of the first ListDelRs in gResponse, which must already hold the reply.
    ''' </summary>
    Public Sub GetAttributesFromDeleteListRq()

        Try
            Dim oXmlDoc As XmlDocument = New XmlDocument()
            oXmlDoc.LoadXml(gResponse)
            Dim oXmlNodeList As XmlNodeList

            If Not oXmlDoc.GetElementsByTagName("ListDelRs") Is Nothing Then
                'Get the first node in the group
                oXmlNodeList = oXmlDoc.GetElementsByTagName("ListDelRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If

            'Get the response for the delete only.  
            gResponseNode = oXmlNodeList.Item(0)

            'Get the statuscode, severity and message
            Dim oAttributeCol As XmlAttributeCollection = gResponseNode.Attributes
            ' If the reply has no ListDelRs, or an attribute is missing, the read throws and the
            ' Catch sets gStatusCode to -1.
            gStatusCode = oAttributeCol.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributeCol.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributeCol.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromDeleteListRq", ex.Message, "")
            gStatusCode = -1
        End Try

    End Sub

    ''' <summary>
    ''' Generic status reader for a delete reply. The element read is _TableNameQB followed by
    ''' "DelRs".
    ''' </summary>
    Public Sub GetAttributesFromDelRs(ByVal _TableNameQB As String)

        Try
            ' This check runs before LoadXml, so this reply is reported as status "105433" with
            ' severity "Error" without being parsed.
            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                Exit Sub
            End If

            Dim oXmlDoc As XmlDocument = New XmlDocument()
            oXmlDoc.LoadXml(gResponse)
            Dim oXmlNodeList As XmlNodeList

            ' The element name comes from the table name, so "Customer" gives "CustomerDelRs". XML
            ' tag matching is case-sensitive, so _TableNameQB must match the reply's element name
            ' exactly.
            If Not oXmlDoc.GetElementsByTagName(_TableNameQB & "DelRs") Is Nothing Then
                'Get the first node in the group
                oXmlNodeList = oXmlDoc.GetElementsByTagName(_TableNameQB & "DelRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If

            'Get the response for the delete only.  
            gResponseNode = oXmlNodeList.Item(0)

            'Get the statuscode, severity and message
            Dim oAttributeCol As XmlAttributeCollection = gResponseNode.Attributes
            ' If the reply has no element with this name, Item(0) gives Nothing and reading its
            ' Attributes throws, so the Catch sets gStatusCode to -1. A missing attribute also
            ' throws, and then -1 replaces a code that was already read.
            gStatusCode = oAttributeCol.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributeCol.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributeCol.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromDelRs", ex.Message, "")
            gStatusCode = -1
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as GetAttributesFromDelRs, but for the element _TableNameQB followed by "ModRs".
    ''' For example, "Invoice" gives "InvoiceModRs".
    ''' </summary>
    Public Sub GetAttributesFromModRs(ByVal _TableNameQB As String)

        Try
            ' This check runs before LoadXml, so this reply is reported as status "105433" with
            ' severity "Error" without being parsed.
            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                Exit Sub
            End If

            Dim oXmlDoc As XmlDocument = New XmlDocument()
            oXmlDoc.LoadXml(gResponse)
            Dim oXmlNodeList As XmlNodeList

            If Not oXmlDoc.GetElementsByTagName(_TableNameQB & "ModRs") Is Nothing Then
                'Get the first node in the group
                oXmlNodeList = oXmlDoc.GetElementsByTagName(_TableNameQB & "ModRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If

            'Get the response for the modify only.  
            gResponseNode = oXmlNodeList.Item(0)

            'Get the statuscode, severity and message
            Dim oAttributeCol As XmlAttributeCollection = gResponseNode.Attributes
            ' If the reply has no element with this name, or an attribute is missing, the read
            ' throws and the Catch sets gStatusCode to -1.
            gStatusCode = oAttributeCol.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributeCol.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributeCol.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromModRs", ex.Message, "")
            gStatusCode = -1
        End Try

    End Sub

    ''' <summary>
    ''' Reads the first element named _TableNameQB followed by "AddRs", so "Vendor" gives
    ''' "VendorAddRs". gResponse must hold the reply before this runs.
    ''' </summary>
    Public Sub GetAttributesFromAddRs(ByVal _TableNameQB As String)

        Try
            Dim oXmlDoc As XmlDocument = New XmlDocument()
            oXmlDoc.LoadXml(gResponse)
            Dim oXmlNodeList As XmlNodeList

            If Not oXmlDoc.GetElementsByTagName(_TableNameQB & "AddRs") Is Nothing Then
                'Get the first node in the group
                oXmlNodeList = oXmlDoc.GetElementsByTagName(_TableNameQB & "AddRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If

            'Get the response for the add only.  
            gResponseNode = oXmlNodeList.Item(0)

            'Get the statuscode, severity and message
            Dim oAttributeCol As XmlAttributeCollection = gResponseNode.Attributes
            ' If the reply has no element with this name, or an attribute is missing, the read
            ' throws and the Catch sets gStatusCode to -1.
            gStatusCode = oAttributeCol.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributeCol.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributeCol.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromAddRs", ex.Message, "")
            gStatusCode = -1
        End Try

    End Sub

    ''' <summary>
    ''' Returns ItemSalesTax only when the reply contains an ItemSalesTaxRet. Every other item type,
    ''' an empty ListID and FullName, or a failure yields UnknownType.
    ''' </summary>
    Public Function CheckItemType(Optional _ListID As String = "", Optional _FullName As String = "") As qbTableName

        Try
            'This routine will query QuickBooks for an item with a specified ListID or FullName,
            'and return the type as a qbTableName enumeration

            Dim oItemSalesTaxes As ItemSalesTaxes
            Dim _RequestString As String
            Dim oXmlDoc As System.Xml.XmlDocument
            Dim oXmlNodeList As System.Xml.XmlNodeList
            Dim _xmlNodeRecord As XmlNode

            'Validate
            If (_ListID = "" And _FullName = "") Then Return qbTableName.UnknownType

            'create the class
            Dim oXmlBldr As XMLBLDR = New XMLBLDR

            'initialize the properties    
            _RequestString = ""

            'build the request
            With oXmlBldr
                .NewClear()
                .OpenAggregateOnly("ItemQueryRq")
                ' ListID wins when both are given. FullName is sent only when ListID is empty.
                If (_ListID <> "") Then
                    .CreateElement("ListID", _ListID)
                ElseIf (_FullName <> "") Then
                    .CreateElement("FullName", _FullName)
                End If
                .EndAggregate("ItemQueryRq")

                'set the request
                _RequestString = .NewSendRequest
            End With

            'query the item
            oXmlDoc = New XmlDocument()
            ' NewSendRequest returns the reply text, so this parses the reply, not the request.
            oXmlDoc.LoadXml(_RequestString)

            'Verify that it contains the ItemQueryRs node
            oXmlNodeList = oXmlDoc.GetElementsByTagName("ItemQueryRs")
            If oXmlNodeList.Count > 0 Then

                'The first node in the group is the response.  The rest return in the aggregate should be checked.
                _xmlNodeRecord = oXmlNodeList.Item(0)

                oItemSalesTaxes = New ItemSalesTaxes

                Dim _ItemSalesTaxRecordList As System.Collections.Generic.List(Of ItemSalesTax) = New System.Collections.Generic.List(Of ItemSalesTax)

                ' A path starting with "//" searches from the document root, not only beneath
                ' _xmlNodeRecord.
                Dim _SalesTaxRecords = _xmlNodeRecord.SelectNodes("//ItemSalesTaxRet")

                If _SalesTaxRecords.Count > 0 Then
                    Return qbTableName.ItemSalesTax
                Else
                    Return qbTableName.UnknownType
                End If

            End If

            'finally, return as an Unknown qbTableName
            Return qbTableName.UnknownType

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckItemType", gMyName, False)
            NewError("ModuleDLL", "CheckItemType", ex.Message, "")
            Return qbTableName.UnknownType
        End Try
    End Function

#Region "Delete Txn Records from Databases"

    ''' <summary>
    ''' Removes the mirror row for one transaction, using the provider picked from
    ''' gDatabaseSchema.DbType. _RecordDeleted reports whether any row was removed. Errors are
    ''' logged and not rethrown.
    ''' </summary>
    Public Sub DeleteTxnRecordFromDB(ByVal _tableNameDB As String, ByVal _TxnID As String, Optional ByRef _RecordDeleted As Boolean = False)

        Try
            'pick the current database type
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    DeleteTxnRecordFromDBAccess(_tableNameDB, _TxnID, _RecordDeleted)
                ' SQL Server and Azure share the SqlClient path.
                Case DatabaseType.SQLServer
                    DeleteTxnRecordFromDBSql(_tableNameDB, _TxnID, _RecordDeleted)
                Case DatabaseType.Azure
                    DeleteTxnRecordFromDBSql(_tableNameDB, _TxnID, _RecordDeleted)
                Case DatabaseType.MySql
                    DeleteTxnRecordFromDBMySql(_tableNameDB, _TxnID, _RecordDeleted)
                Case DatabaseType.Oracle
                    DeleteTxnRecordFromDBOracle(_tableNameDB, _TxnID, _RecordDeleted)
                ' Any other DbType deletes nothing and leaves _RecordDeleted unchanged.
                Case Else
                    'do nothing
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteTxnRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteTxnRecordFromDB", ex.Message, "")
        End Try

    End Sub

    Private Sub DeleteTxnRecordFromDBAccess(ByVal _tableNameDB As String, ByVal _TxnID As String, Optional ByRef _RecordDeleted As Boolean = False)

        Try
            Dim sSQL As String
            Dim _tableName As String

            'check exceptions based on table name
            _tableName = ""
            ' These three names are bracketed so Access reads them as identifiers, not keywords.
            ' Every other name is used as given.
            If (_tableNameDB = "check") Or (_tableNameDB = "transaction") Or (_tableNameDB = "currency") Then
                _tableName = "[" & _tableNameDB & "]"
            Else
                _tableName = _tableNameDB
            End If

            ' The table name is spliced into the SQL text, so it must be an exact table name from
            ' the mirror schema. Only the TxnID value goes through a parameter.
            sSQL = "DELETE FROM " & _tableName & " WHERE TxnID=@TxnID"

            ' OleDb binds parameters by position, not by name. With a single placeholder, the
            ' value always lands on TxnID.
            commandAccess = New OleDbCommand(sSQL, oConnAccess)

            With commandAccess
                .Connection = oConnAccess
                .CommandType = System.Data.CommandType.Text
                .CommandText = sSQL

                'Clear params list for new query
                .Parameters.Clear()

                'The parameter name should map to TxnID field
                commandAccess.Parameters.AddWithValue("@TxnID", _TxnID)
            End With

            ' ExecuteNonQuery returns the row count, which VB converts to Boolean: 0 rows gives
            ' False, and any other count, such as 1 or 2, gives True. If an exception is raised,
            ' the Catch runs instead and _RecordDeleted keeps whatever value the caller passed in.
            _RecordDeleted = commandAccess.ExecuteNonQuery
            ' The command lives in a module field shared by every delete, so two deletes running
            ' at once would overwrite each other's command.
            commandAccess.Dispose()

        Catch ex As Exception
            If commandAccess IsNot Nothing Then commandAccess.Dispose()
            glog.LogEntry(gError, ex.Message & ". Method: DeleteTxnRecordFromDBAccess", gMyName, False)
            NewError("ModuleDLL", "DeleteTxnRecordFromDBAccess", ex.Message, "")
        End Try

    End Sub

    Private Sub DeleteTxnRecordFromDBMySql(ByVal _tableNameDB As String, ByVal _TxnID As String, Optional ByRef _RecordDeleted As Boolean = False)

        Try
            Dim sSQL As String
            Dim _tableName As String

            'check exceptions based on table name
            _tableName = ""
            ' Backticks make MySQL read these three names as identifiers, not keywords.
            If (_tableNameDB = "check") Or (_tableNameDB = "transaction") Or (_tableNameDB = "currency") Then
                _tableName = "`" & _tableNameDB & "`"
            Else
                _tableName = _tableNameDB
            End If

            sSQL = "DELETE FROM " & _tableName & " WHERE TxnID=@TxnID"

            commandMySQL = New MySqlCommand(sSQL, oConnMySQL)

            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = sSQL

                'Clear params list for new query
                .Parameters.Clear()

                'The parameter name should map to TxnID field
                commandMySQL.Parameters.AddWithValue("@TxnID", _TxnID)
            End With

            ' The row count becomes a Boolean here as well, so 0 rows gives False and any other
            ' count gives True.
            _RecordDeleted = commandMySQL.ExecuteNonQuery
            commandMySQL.Dispose()

        Catch ex As Exception
            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
            glog.LogEntry(gError, ex.Message & ". Method: DeleteTxnRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteTxnRecordFromDBMySql", ex.Message, "")
        End Try

    End Sub

    Private Sub DeleteTxnRecordFromDBOracle(ByVal _tableNameDB As String, ByVal _TxnID As String, Optional ByRef _RecordDeleted As Boolean = False)

        Try
            Dim sSQL As String
            Dim _tableName As String

            'check exceptions based on table name
            _tableName = ""
            ' In Oracle the mirror table for "check" is named "checks". The names "transaction"
            ' and "currency" pass through unchanged.
            If (_tableNameDB = "check") Then
                _tableName = "checks"
            Else
                _tableName = _tableNameDB
            End If

            sSQL = "DELETE FROM " & _tableName & " WHERE TxnID=:TxnID"

            commandOracle = New OracleCommand(sSQL, oConnOracle)

            With commandOracle
                .Connection = oConnOracle
                .CommandType = System.Data.CommandType.Text
                .CommandText = sSQL

                'Clear params list for new query
                .Parameters.Clear()

                'The parameter name should map to TxnID field
                'For ORACLE - the parameter NAME here should match the NAME in the SQL (with the ":" prefix), but the order of the parameter listing is what is critical.
                .Parameters.Add(New OracleParameter("TxnID", _TxnID))
            End With

            ' The row count becomes a Boolean here as well. On an exception, _RecordDeleted keeps
            ' the caller's value.
            _RecordDeleted = commandOracle.ExecuteNonQuery
            commandOracle.Dispose()

        Catch ex As Exception
            If commandOracle IsNot Nothing Then commandOracle.Dispose()
            glog.LogEntry(gError, ex.Message & ". Method: DeleteTxnRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteTxnRecordFromDBOracle", ex.Message, "")
        End Try

    End Sub

    Private Sub DeleteTxnRecordFromDBSql(ByVal _tableNameDB As String, ByVal _TxnID As String, Optional ByRef _RecordDeleted As Boolean = False)

        Try
            Dim sSQL As String
            Dim _tableName As String

            'check exceptions based on table name
            _tableName = ""
            ' These three names are bracketed so SQL Server reads them as identifiers, not
            ' keywords.
            If (_tableNameDB = "check") Or (_tableNameDB = "transaction") Or (_tableNameDB = "currency") Then
                _tableName = "[" & _tableNameDB & "]"
            Else
                _tableName = _tableNameDB
            End If

            sSQL = "DELETE FROM " & _tableName & " WHERE TxnID=@TxnID"

            commandSQL = New SqlCommand(sSQL, oConnSQL)

            With commandSQL
                .Connection = oConnSQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = sSQL

                'Clear params list for new query
                .Parameters.Clear()

                'The parameter name should map to TxnID field
                commandSQL.Parameters.AddWithValue("@TxnID", _TxnID)
            End With

            ' The row count becomes a Boolean here as well. On an exception, _RecordDeleted keeps
            ' the caller's value.
            _RecordDeleted = commandSQL.ExecuteNonQuery
            commandSQL.Dispose()

        Catch ex As Exception
            If commandSQL IsNot Nothing Then commandSQL.Dispose()
            glog.LogEntry(gError, ex.Message & ". Method: DeleteTxnRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteTxnRecordFromDBSql", ex.Message, "")
        End Try

    End Sub

#End Region

#Region "Delete DataExtDef Records from Databases"

    ''' <summary>
    ''' Removes the mirror row for one custom field definition, using the provider picked from
    ''' gDatabaseSchema.DbType. Errors are logged and not rethrown.
    ''' </summary>
    Public Sub DeleteDataExtDefRecordFromDB(ByVal _tableNameDB As String, ByVal _DataExtID As String)

        Try
            'pick the current database type
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    DeleteDataExtDefRecordFromDBAccess(_tableNameDB, _DataExtID)
                Case DatabaseType.SQLServer
                    DeleteDataExtDefRecordFromDBSql(_tableNameDB, _DataExtID)
                Case DatabaseType.Azure
                    DeleteDataExtDefRecordFromDBSql(_tableNameDB, _DataExtID)
                Case DatabaseType.MySql
                    DeleteDataExtDefRecordFromDBMySql(_tableNameDB, _DataExtID)
                Case DatabaseType.Oracle
                    DeleteDataExtDefRecordFromDBOracle(_tableNameDB, _DataExtID)
                ' Any other DbType deletes nothing.
                Case Else
                    'do nothing
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteDataExtDefRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromDB", ex.Message, "")
        End Try

    End Sub

    Private Sub DeleteDataExtDefRecordFromDBAccess(ByVal _tableNameDB As String, ByVal _DataExtID As String)

        Try
            Dim sSQL As String

            ' The table name is spliced into the SQL text, so it must be an exact table name. Only
            ' the DataExtID value is parameterised.
            sSQL = "DELETE FROM " & _tableNameDB & " WHERE DataExtID=@DataExtID"

            ' OleDb binds by position. With one placeholder, the name "@DataExtID" does not affect
            ' binding.
            commandAccess = New OleDbCommand(sSQL, oConnAccess)

            With commandAccess
                .Connection = oConnAccess
                .CommandType = System.Data.CommandType.Text
                .CommandText = sSQL

                'Clear params list for new query
                .Parameters.Clear()

                'The parameter name should map to _DataExtID field
                commandAccess.Parameters.AddWithValue("@DataExtID", _DataExtID)
            End With

            ' The row count is discarded, so callers get no signal whether a definition row
            ' existed.
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()

        Catch ex As Exception
            If commandAccess IsNot Nothing Then commandAccess.Dispose()
            glog.LogEntry(gError, ex.Message & ". Method: DeleteDataExtDefRecordFromDBAccess", gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromDBAccess", ex.Message, "")
        End Try

    End Sub

    Private Sub DeleteDataExtDefRecordFromDBMySql(ByVal _tableNameDB As String, ByVal _DataExtID As String)

        Try
            Dim sSQL As String

            sSQL = "DELETE FROM " & _tableNameDB & " WHERE DataExtID=@DataExtID"

            commandMySQL = New MySqlCommand(sSQL, oConnMySQL)

            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = sSQL

                'Clear params list for new query
                .Parameters.Clear()

                'The parameter name should map to _DataExtID field
                commandMySQL.Parameters.AddWithValue("@DataExtID", _DataExtID)
            End With

            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()

        Catch ex As Exception
            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
            glog.LogEntry(gError, ex.Message & ". Method: DeleteDataExtDefRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromDBMySql", ex.Message, "")
        End Try

    End Sub

    Private Sub DeleteDataExtDefRecordFromDBOracle(ByVal _tableNameDB As String, ByVal _DataExtID As String)

        Try
            Dim sSQL As String

            ' The placeholder uses the ":" prefix that Oracle expects, where the other providers
            ' use "@".
            sSQL = "DELETE FROM " & _tableNameDB & " WHERE DataExtID=:DataExtID"

            commandOracle = New OracleCommand(sSQL, oConnOracle)

            With commandOracle
                .Connection = oConnOracle
                .CommandType = System.Data.CommandType.Text
                .CommandText = sSQL

                'Clear params list for new query
                .Parameters.Clear()

                'The parameter name should map to DataExtID field
                'For ORACLE - the parameter NAME here should match the NAME in the SQL (with the ":" prefix), but the order of the parameter listing is what is critical.
                .Parameters.Add(New OracleParameter("DataExtID", _DataExtID))
            End With

            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()

        Catch ex As Exception
            If commandOracle IsNot Nothing Then commandOracle.Dispose()
            glog.LogEntry(gError, ex.Message & ". Method: DeleteDataExtDefRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromDBOracle", ex.Message, "")
        End Try

    End Sub

#End Region


#End Region

End Module
