' Writes a status value back into the Operation column of a database row, and builds the DataExt
' (custom field) elements that go into SDK request XML. SetOperationFieldTxnID checks two config
' flags and then hands off, by gDatabaseSchema.DbType, to one routine per database engine. Each
' routine runs a parameterized UPDATE through the module-level command and connection fields.
' Custom field values live in gCustomFieldList, a fixed 15-slot list that CustomFieldsListMaker
' fills, storing "Null" for empty slots. The DataExt builders map a value to its field name in one
' of two ways, by splitting "name:value" text or by the value's 1-based slot position, and then
' write elements through the shared gXmlBuilder.
Imports System.Data.OleDb
Imports Enumerations
Imports Microsoft.VisualBasic.FileIO.FileSystem

Partial Public Module Module_SDKCore

    ''' <summary>
    ''' Updates the row matched by ListID in a SQL Server or Azure table. When
    ''' SetOperationFieldToResult is set, Operation gets gOperationResult; otherwise, when
    ''' SetOperationFieldToNULL is set, it gets DBNull. Errors are logged and recorded through
    ''' NewError but are not rethrown, so the caller carries on as if the update ran.
    ''' </summary>
    Private Sub SetOperationFieldListIDSql(_tableName As String, _ListID As String)
        Try
            ' CHECK and TRANSACTION are reserved words in T-SQL, so those two table names are
            ' wrapped in square brackets. Every other name is used exactly as passed.
            If _tableName = "check" Then
                _tableName = "[check]"
            End If
            If _tableName = "transaction" Then
                _tableName = "[transaction]"
            End If
            Dim mySQLText As String
            ' The table name is joined into the text because an identifier cannot be bound as a
            ' parameter; only the Operation and ListID values go through parameters.
            mySQLText = "UPDATE " & _tableName & " Set Operation=@Operation WHERE ListID=@ListID"

            ' The new command replaces the module-level commandSQL and runs on the shared
            ' oConnSQL, which has to be open before ExecuteNonQuery is called.
            commandSQL = New SqlClient.SqlCommand(mySQLText, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = Data.CommandType.Text
                .CommandText = mySQLText
                .Parameters.Clear()
                ' If both flags are set, the result text wins over NULL.
                If gConfig.SetOperationFieldToResult Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)
                ElseIf gConfig.SetOperationFieldToNULL Then
                    .Parameters.AddWithValue("@Operation", Convert.DBNull)
                End If

                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            ' The affected-row count is ignored, so a ListID that matches no row changes nothing
            ' and raises no error.
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldListIDSql", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Oracle form of the ListID update. Flag handling and error handling are the same as in the
    ''' SQL Server routine.
    ''' </summary>
    Private Sub SetOperationFieldListIDOracle(_tableName As String, _ListID As String)
        Try
            ' A table passed as check is addressed here as checks. All other names pass through
            ' unchanged.
            If _tableName = "check" Then
                _tableName = "checks"
            End If

            Dim mySQLText As String
            ' Oracle placeholders use a colon prefix. ODP.NET binds by position unless BindByName
            ' is set, so the parameters below are added in placeholder order: Operation first,
            ' then ListID.
            mySQLText = "UPDATE " & _tableName & " Set Operation=:Operation WHERE ListID=:ListID"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(mySQLText, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = Data.CommandType.Text
                .CommandText = mySQLText
                .Parameters.Clear()
                If gConfig.SetOperationFieldToResult Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Operation", gOperationResult))
                ElseIf gConfig.SetOperationFieldToNULL Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Operation", Convert.DBNull))
                End If
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _ListID))
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldListIDOracle", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' MySQL form of the ListID update. The table name is used exactly as given, with no quoting.
    ''' </summary>
    Private Sub SetOperationFieldListIDMySql(_tableName As String, _ListID As String)
        Try
            Dim mySQLText As String
            mySQLText = "UPDATE " & _tableName & " Set Operation=@Operation  WHERE ListID=@ListID"

            ' The command is built on the shared oConnMySQL and is stored in the module-level
            ' commandMySQL.
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(mySQLText, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = Data.CommandType.Text
                .CommandText = mySQLText
                .Parameters.Clear()
                If gConfig.SetOperationFieldToResult Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)
                ElseIf gConfig.SetOperationFieldToNULL Then
                    .Parameters.AddWithValue("@Operation", Convert.DBNull)
                End If
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldListIDMySql", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Access form of the ListID update, run through OleDb on the shared oConnAccess.
    ''' </summary>
    Private Sub SetOperationFieldListIDAccess(_tableName As String, _ListID As String)
        Try
            Dim mySQLText As String
            mySQLText = "UPDATE " & _tableName & " Set Operation=@Operation WHERE ListID=@ListID"

            commandAccess = New OleDb.OleDbCommand(mySQLText, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = Data.CommandType.Text
                .CommandText = mySQLText
                ' OleDb ignores parameter names and binds by position, so @Operation has to be
                ' added before @ListID to line up with the order of the placeholders in the text.
                .Parameters.Clear()
                If gConfig.SetOperationFieldToResult Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)
                ElseIf gConfig.SetOperationFieldToNULL Then
                    .Parameters.AddWithValue("@Operation", Convert.DBNull)
                End If
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldListIDAccess", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point for marking a transaction row, found by TxnID, with the operation
    ''' outcome. It picks the engine-specific routine for the configured database type.
    ''' </summary>
    Public Sub SetOperationFieldTxnID(_tableName As String, _TxnID As String)
        Try
            ' With both flags off there is no value to write, so no UPDATE is sent at all. This
            ' also means the routines below always have one Operation value to bind.
            If gConfig.SetOperationFieldToNULL = False And gConfig.SetOperationFieldToResult = False Then
                Exit Sub
            End If

            ' Azure and SQL Server share one routine because both go through SqlClient. A DbType
            ' value not listed here falls through the Select, and nothing is updated.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    SetOperationFieldTxnIDAccess(_tableName, _TxnID)
                Case DatabaseType.SQLServer
                    SetOperationFieldTxnIDSql(_tableName, _TxnID)
                Case DatabaseType.Azure
                    SetOperationFieldTxnIDSql(_tableName, _TxnID)
                Case DatabaseType.MYSQL
                    SetOperationFieldTxnIDMySql(_tableName, _TxnID)
                Case DatabaseType.Oracle
                    SetOperationFieldTxnIDOracle(_tableName, _TxnID)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldTxnID", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the ListID SQL Server routine, except that the row is matched on TxnID.
    ''' </summary>
    Private Sub SetOperationFieldTxnIDSql(_tableName As String, _TxnID As String)
        Try
            ' The reserved table names check and transaction are bracket-quoted for T-SQL.
            If _tableName = "check" Then
                _tableName = "[check]"
            End If
            If _tableName = "transaction" Then
                _tableName = "[transaction]"
            End If
            Dim mySQLText As String
            mySQLText = "UPDATE " & _tableName & " Set Operation=@Operation WHERE TxnID=@TxnID"

            commandSQL = New SqlClient.SqlCommand(mySQLText, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = Data.CommandType.Text
                .CommandText = mySQLText
                .Parameters.Clear()
                If gConfig.SetOperationFieldToResult Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)
                ElseIf gConfig.SetOperationFieldToNULL Then
                    .Parameters.AddWithValue("@Operation", Convert.DBNull)
                End If

                .Parameters.AddWithValue("@TxnID", _TxnID)
            End With
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldTxnIDSql", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Oracle form of the TxnID update. A table passed as check is mapped to checks, as in the
    ''' ListID form.
    ''' </summary>
    Private Sub SetOperationFieldTxnIDOracle(_tableName As String, _TxnID As String)
        Try
            If _tableName = "check" Then
                _tableName = "checks"
            End If

            Dim mySQLText As String
            mySQLText = "UPDATE " & _tableName & " Set Operation=:Operation WHERE TxnID=:TxnID"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(mySQLText, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = Data.CommandType.Text
                .CommandText = mySQLText
                .Parameters.Clear()
                If gConfig.SetOperationFieldToResult Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Operation", gOperationResult))
                ElseIf gConfig.SetOperationFieldToNULL Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Operation", Convert.DBNull))
                End If
                ' TxnID is added after Operation to match positional binding.
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", _TxnID))
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldTxnIDOracle", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' MySQL form of the TxnID update.
    ''' </summary>
    Private Sub SetOperationFieldTxnIDMySql(_tableName As String, _TxnID As String)
        Try
            ' CHECK is a reserved word in MySQL, so that table name is quoted with backticks.
            ' Other names are left bare.
            If _tableName = "check" Then _tableName = "`check`"
            Dim mySQLText As String
            mySQLText = "UPDATE " & _tableName & " Set Operation=@Operation  WHERE TxnID=@TxnID"

            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(mySQLText, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = Data.CommandType.Text
                .CommandText = mySQLText
                .Parameters.Clear()
                If gConfig.SetOperationFieldToResult Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)
                ElseIf gConfig.SetOperationFieldToNULL Then
                    .Parameters.AddWithValue("@Operation", Convert.DBNull)
                End If
                .Parameters.AddWithValue("@TxnID", _TxnID)
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldTxnIDMySql", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Access form of the TxnID update through OleDb.
    ''' </summary>
    Private Sub SetOperationFieldTxnIDAccess(_tableName As String, _TxnID As String)
        Try
            Dim mySQLText As String
            mySQLText = "UPDATE " & _tableName & " Set Operation=@Operation WHERE TxnID=@TxnID"

            commandAccess = New OleDb.OleDbCommand(mySQLText, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = Data.CommandType.Text
                .CommandText = mySQLText
                .Parameters.Clear()
                If gConfig.SetOperationFieldToResult Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)
                ElseIf gConfig.SetOperationFieldToNULL Then
                    .Parameters.AddWithValue("@Operation", Convert.DBNull)
                End If

                ' OleDb binds by position, so TxnID is added last to match where @TxnID appears in
                ' the text.
                .Parameters.AddWithValue("@TxnID", _TxnID)
            End With
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldTxnIDAccess", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one complete DataExt aggregate to gXmlBuilder for a line being added, then returns
    ''' True. It returns False and writes nothing when no field name can be found for the value.
    ''' </summary>
    Public Function BuildDataExtAddLineRet(_customField As String, _tableName As String) As Boolean
        ' "Null" is the placeholder CustomFieldsListMaker stores for an empty slot, so unset slots
        ' produce no element.
        If _customField = "" Or _customField = "Null" Then
            Return False
        End If

        Dim DataExtName As String = ""
        Dim DataExtValue As String = ""

        Dim mySplit() As String = Nothing

        ' In name mode, the value text carries its own field name. For example, " Color : Red " is
        ' trimmed and split into the name "Color" and the value "Red". Only the first two pieces
        ' are used, so "Note:a:b" gives the value "a". Text with no colon leaves the name empty,
        ' and the check further down returns False.
        If gPrintCustomFieldName = True Then
            'there is a limitation with the function, as it expects the custom field name and value both
            If (_customField.Contains(":")) Then
                mySplit = Split(Trim(_customField), ":")
                DataExtName = Trim(mySplit(0))

                If mySplit.Length > 1 Then
                    DataExtValue = Trim(mySplit(1))
                End If

                If DataExtName = "" Or DataExtValue = "" Then
                    'And can't be blank
                    Return False
                End If
            End If
        Else
            'both based on finding the position
            Dim counter As Long = 0
            ' The counter becomes the 1-based slot of the first entry equal to the value. For
            ' example, in {"Blue","Null","Large"}, "Large" gives 3. If the same value also sits in
            ' an earlier slot, that earlier position is used. If nothing matches, the counter ends
            ' at the list length, which is 15 for a list built by CustomFieldsListMaker.
            For Each item As String In gCustomFieldList
                counter += 1
                If _customField = item Then
                    Exit For    ' leaves the loop early and continues after Next
                End If
            Next
            ' The field name comes from the definitions for this table at that position. An empty
            ' result means no field is defined there, which leads to False below.
            DataExtName = gDataExtDef.GetCustomFieldNameByPosition(counter, _tableName)
            DataExtValue = _customField
        End If

        If DataExtName = "" Then
            Return False
        End If

        ' Unlike BuildDataExtMod, this method opens and closes its own DataExt aggregate. It does
        ' so inside whatever aggregate the caller currently has open in gXmlBuilder, and OwnerID
        ' is always written as 0.
        With gXmlBuilder
            .OpenAggregateOnly("DataExt", "", "", "")

            .CreateElement("OwnerID", 0)

            .CreateElement("DataExtName", DataExtName)
            .CreateElement("DataExtValue", DataExtValue)

            .EndAggregate("DataExt")
        End With
        Return True
    End Function

    ''' <summary>
    ''' Writes the inner elements of a DataExt modify without opening an aggregate, so the caller
    ''' must open and close the enclosing element. The owner is a list object when ListDataExtType
    ''' is given and a transaction when TxnDataExtType is given; if both are given, the list form
    ''' wins. Errors are logged and returned as False.
    ''' </summary>
    Public Function BuildDataExtMod(_customField As String, _customFieldPosition As Integer, Optional ListDataExtType As String = "", Optional ListID As String = "", Optional FullName As String = "", Optional TxnDataExtType As String = "", Optional TxnID As String = "", Optional TxnLineID As String = "") As Boolean
        Try
            Dim DataExtName As String = ""
            Dim DataExtValue As String = ""

            Dim mySplit() As String = Nothing

            ' Same "name:value" split as in BuildDataExtAddLineRet, but an empty value is allowed
            ' here; it simply leaves DataExtValue out of the output. A missing colon still leaves
            ' the name empty and gives False.
            If gPrintCustomFieldName = True Then
                'there is a limitation with the function, as it expects the custom field name and value both
                If (_customField.Contains(":")) Then
                    mySplit = Split(Trim(_customField), ":")
                    DataExtName = Trim(mySplit(0))

                    If mySplit.Length > 1 Then
                        DataExtValue = Trim(mySplit(1))
                    End If

                End If
            Else
                'both based on finding the position
                Dim counter As Long = _customFieldPosition
                Dim strType As String = ""
                ' The owner type chooses which definitions the name is looked up in. Without a
                ' list type or a transaction type there is nothing to resolve against, so the
                ' method returns before writing anything.
                If ListDataExtType <> "" Then
                    strType = ListDataExtType
                ElseIf TxnDataExtType <> "" Then
                    strType = TxnDataExtType
                Else
                    'What else do I compare to? BuildDataExt does not have the ListDataExtRef or TxnDataExtRef to compare
                    Return False
                End If
                ' Entries for a transaction line, marked by a non-empty TxnLineID, take their name
                ' from the Item definitions at that position rather than from the transaction
                ' type's definitions.
                If TxnLineID <> "" Then
                    'get Item
                    DataExtName = gDataExtDef.GetCustomFieldNameByPosition(counter, "Item")
                Else
                    DataExtName = gDataExtDef.GetCustomFieldNameByPosition(counter, strType)
                End If
                DataExtValue = _customField
            End If

            If DataExtName = "" Then
                Return False
            End If
            ' The "Null" placeholder becomes empty here. The name and the owner reference are
            ' still written, but the DataExtValue element is omitted.
            If DataExtValue = "Null" Then
                DataExtValue = ""
            End If

            With gXmlBuilder
                ' Elements are written in this order: OwnerID (always 0), DataExtName, the owner
                ' type and reference, and finally the value when it is present.
                .CreateElement("OwnerID", 0)

                .CreateElement("DataExtName", DataExtName)
                If ListDataExtType <> "" Then
                    .CreateElement("ListDataExtType", ListDataExtType)
                    .OpenAggregateOnly("ListObjRef", "", "", "")
                    ' A list owner is referenced by ListID, or by FullName when no ListID is
                    ' given. When both are empty, an empty ListObjRef is written.
                    If ListID <> "" Then
                        .CreateElement("ListID", ListID)
                    ElseIf FullName <> "" Then
                        .CreateElement("FullName", FullName)
                    End If
                    .EndAggregate("ListObjRef")
                ElseIf TxnDataExtType <> "" Then
                    ' For a transaction owner, TxnID is written even when it is empty. TxnLineID
                    ' is added only when it is supplied.
                    .CreateElement("TxnDataExtType", TxnDataExtType)
                    .CreateElement("TxnID", TxnID)
                    If TxnLineID <> "" Then
                        .CreateElement("TxnLineID", TxnLineID)
                    End If
                End If
                If DataExtValue <> "" Then
                    .CreateElement("DataExtValue", DataExtValue)
                End If
            End With
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildDataExtMod", gMyName, False)
            NewError("ModuleDLL", "BuildDataExtMod", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The form the handlers call with the owner's table and ID (and empty arguments) instead of a
    ''' position. The position is the field's place in gCustomFieldList, as BuildDataExtAddLineRet
    ''' finds it, and the ID is a TxnID when the catalogue holds the table as a transaction.
    ''' </summary>
    Public Function BuildDataExtMod(_customField As String, _tableName As String, _ID As String, ParamArray _emptyArguments() As String) As Boolean
        ' Find returns Nothing when no table's TableNameQB equals _tableName, and that case is
        ' handled as a list owner. The position is IndexOf plus 1. For example, "Large" in the
        ' third slot gives IndexOf 2 and position 3, while a value absent from the list gives -1
        ' and position 0.
        Dim _table As SDKDatabase.QBTable = gTableList.GetTableList.Find(Function(t) t.TableNameQB = _tableName)
        If _table IsNot Nothing AndAlso _table.IsTxn Then
            ' The arguments go in by position: empty ListDataExtType, ListID and FullName, then
            ' _tableName as TxnDataExtType and _ID as TxnID.
            Return BuildDataExtMod(_customField, gCustomFieldList.IndexOf(_customField) + 1, "", "", "", _tableName, _ID)
        End If
        ' For a list owner, _tableName becomes ListDataExtType and _ID becomes ListID. The
        ' transaction arguments keep their empty defaults.
        Return BuildDataExtMod(_customField, gCustomFieldList.IndexOf(_customField) + 1, _tableName, _ID)
    End Function

    ''' <summary>
    ''' Replaces the global gCustomFieldList with a new list of exactly 15 entries in parameter
    ''' order, storing "Null" for each empty argument. Slot n sits at index n-1, and that position
    ''' is what the DataExt builders resolve names by. The global list object itself is returned, so
    ''' changes made through the returned reference also change the global.
    ''' </summary>
    Public Function CustomFieldsListMaker(Optional CustomField1 As String = "", Optional CustomField2 As String = "", Optional CustomField3 As String = "", Optional CustomField4 As String = "", Optional CustomField5 As String = "", Optional CustomField6 As String = "", Optional CustomField7 As String = "", Optional CustomField8 As String = "", Optional CustomField9 As String = "", Optional CustomField10 As String = "", Optional CustomField11 As String = "", Optional CustomField12 As String = "", Optional CustomField13 As String = "", Optional CustomField14 As String = "", Optional CustomField15 As String = "") As List(Of String)
        ' The assignment happens before the Try, so even if a later step fails, the global list is
        ' a fresh one and never the previous call's list.
        gCustomFieldList = New List(Of String)
        Try
            If CustomField1 <> "" Then
                gCustomFieldList.Add(CustomField1)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField2 <> "" Then
                gCustomFieldList.Add(CustomField2)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField3 <> "" Then
                gCustomFieldList.Add(CustomField3)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField4 <> "" Then
                gCustomFieldList.Add(CustomField4)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField5 <> "" Then
                gCustomFieldList.Add(CustomField5)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField6 <> "" Then
                gCustomFieldList.Add(CustomField6)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField7 <> "" Then
                gCustomFieldList.Add(CustomField7)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField8 <> "" Then
                gCustomFieldList.Add(CustomField8)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField9 <> "" Then
                gCustomFieldList.Add(CustomField9)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField10 <> "" Then
                gCustomFieldList.Add(CustomField10)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField11 <> "" Then
                gCustomFieldList.Add(CustomField11)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField12 <> "" Then
                gCustomFieldList.Add(CustomField12)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField13 <> "" Then
                gCustomFieldList.Add(CustomField13)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField14 <> "" Then
                gCustomFieldList.Add(CustomField14)
            Else
                gCustomFieldList.Add("Null")
            End If

            If CustomField15 <> "" Then
                gCustomFieldList.Add(CustomField15)
            Else
                gCustomFieldList.Add("Null")
            End If
            ' Returning the same instance lets the caller read the slots right away, in step with
            ' what the builders will search.
            Return gCustomFieldList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CustomFieldsListMaker", gMyName, False)
            NewError("ModuleDLL", "CustomFieldsListMaker", ex.Message, "", Nothing)
            Return gCustomFieldList
        End Try
    End Function
    ''' <summary>
    ''' Builds the same 15-slot layout with "Null" placeholders, but into a new local list.
    ''' gCustomFieldList is left untouched, so the list the DataExt builders search does not change.
    ''' </summary>
    Public Function CustomFieldsListCopier(Optional CustomField1 As String = "", Optional CustomField2 As String = "", Optional CustomField3 As String = "", Optional CustomField4 As String = "", Optional CustomField5 As String = "", Optional CustomField6 As String = "", Optional CustomField7 As String = "", Optional CustomField8 As String = "", Optional CustomField9 As String = "", Optional CustomField10 As String = "", Optional CustomField11 As String = "", Optional CustomField12 As String = "", Optional CustomField13 As String = "", Optional CustomField14 As String = "", Optional CustomField15 As String = "") As List(Of String)
        Dim zCustomFieldList As New List(Of String)
        Try
            If CustomField1 <> "" Then
                zCustomFieldList.Add(CustomField1)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField2 <> "" Then
                zCustomFieldList.Add(CustomField2)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField3 <> "" Then
                zCustomFieldList.Add(CustomField3)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField4 <> "" Then
                zCustomFieldList.Add(CustomField4)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField5 <> "" Then
                zCustomFieldList.Add(CustomField5)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField6 <> "" Then
                zCustomFieldList.Add(CustomField6)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField7 <> "" Then
                zCustomFieldList.Add(CustomField7)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField8 <> "" Then
                zCustomFieldList.Add(CustomField8)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField9 <> "" Then
                zCustomFieldList.Add(CustomField9)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField10 <> "" Then
                zCustomFieldList.Add(CustomField10)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField11 <> "" Then
                zCustomFieldList.Add(CustomField11)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField12 <> "" Then
                zCustomFieldList.Add(CustomField12)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField13 <> "" Then
                zCustomFieldList.Add(CustomField13)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField14 <> "" Then
                zCustomFieldList.Add(CustomField14)
            Else
                zCustomFieldList.Add("Null")
            End If

            If CustomField15 <> "" Then
                zCustomFieldList.Add(CustomField15)
            Else
                zCustomFieldList.Add("Null")
            End If
            ' Each call returns a separate instance, so editing it has no effect on
            ' gCustomFieldList or on lists returned by earlier calls.
            Return zCustomFieldList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CustomFieldsListCopier", gMyName, False)
            NewError("ModuleDLL", "CustomFieldsListCopier", ex.Message, "", Nothing)
            Return zCustomFieldList
        End Try
    End Function

End Module
