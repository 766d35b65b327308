Partial Public Class Report
    ''' <summary>
    ''' Column names of the report table, named the same way SendReportDataToDatabase* names them
    ''' in the INSERT: the ColType's description, or the column title where the ColType is None.
    ''' RowCategory, RowDataType and RowDataValue are the last three columns WalkReportRet adds.
    ''' </summary>
    Private Function GetReportTableColumns() As List(Of String)
        Dim _columns As New List(Of String)
        For Each _col As ReportColumn In columnDescList
            If _col.colType = qbReportColType.None Then
                _columns.Add(CorrectFieldName(_col.colValue, False))
            Else
                _columns.Add(CorrectFieldName(gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumDescriptionByCode(_col.colType), False))
            End If
        Next
        Return _columns
    End Function

    ''' <summary>
    ''' Drops the report table when it is there and creates it again with one text column per
    ''' report column, on the connection the inserts use.
    ''' </summary>
    Private Sub RecreateReportTable(_command As Object, _dropSql As String, _columnType As String)
        Dim _definitions As New List(Of String)
        For Each _column As String In GetReportTableColumns()
            _definitions.Add(_column & " " & _columnType)
        Next
        _command.CommandType = CommandType.Text
        Try
            _command.CommandText = _dropSql
            _command.ExecuteNonQuery()
        Catch ex As Exception
            ' The table was not there yet.
        End Try
        _command.CommandText = "CREATE TABLE " & DatabaseTableName & " ( " & String.Join(", ", _definitions) & " )"
        _command.ExecuteNonQuery()
        _command.Dispose()
    End Sub

    Private Sub CreateReportTableAccess()
        RecreateReportTable(New OleDb.OleDbCommand With {.Connection = oConnAccess}, "DROP TABLE " & DatabaseTableName, "MEMO")
    End Sub

    Private Sub CreateReportTableSqlServer()
        Dim _command As New SqlClient.SqlCommand With {.Connection = oConnSQL}
        _command.Parameters.AddWithValue("@tableName", DatabaseTableName)
        RecreateReportTable(_command, "IF OBJECT_ID(@tableName, 'U') IS NOT NULL DROP TABLE " & DatabaseTableName, "NVARCHAR(MAX)")
    End Sub

    Private Sub CreateReportTableMySQLServer()
        RecreateReportTable(New MySql.Data.MySqlClient.MySqlCommand With {.Connection = oConnMySQL}, "DROP TABLE IF EXISTS " & DatabaseTableName, "TEXT")
    End Sub

    Private Sub CreateReportTableOracle()
        RecreateReportTable(New Oracle.ManagedDataAccess.Client.OracleCommand With {.Connection = oConnOracle}, "DROP TABLE " & DatabaseTableName, "VARCHAR2(4000)")
    End Sub
End Class
