' Pulls one report out of QuickBooks and stores its rows in a database table. Populate drives the
' whole run. SendReportRqToQB builds a report query through BuildXml_RqReport from ReportType,
' ReportName, the Allows* flags and ReportFilters, and leaves the reply in the shared gResponse.
' WalkReportQueryRs and WalkReportRet turn that reply into columnDescList and reportData, and then
' the table is created and one INSERT per row is sent through the branch for the configured
' database type. The steps pass state through shared globals (gResponse, gStatusCode,
' gStatusMessage, gCancel, gRecordSent, gtotalRecord and the per-database connections and
' commands), so they must run in Populate's order; each step logs its own exceptions instead of
' throwing, and the three events report progress and cancellation.
Imports SDKDatabase
Imports SDKQBConnection.Module_SDKCore
Imports Enumerations

Partial Public Class Report

#Region "Event definitions"
    ''' <summary>
    ''' Carries progress text for the caller, such as "Querying QuickBooks" or "Sending records to
    ''' database".
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Raised once per row, before that row's insert is tried, with the running count from
    ''' gRecordSent and the total from gtotalRecord.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever a step finds gCancel set; that step then stops at once instead of going on
    ''' to the next stage.
    ''' </summary>
    Public Event CancelEvent()
#End Region
#Region "Declares QuickBooks Atributes"
    Public Const TableNameQB As String = "Report"

    ''' <summary>
    ''' Title, subtitle, basis and the three counts below are filled from the reply by
    ''' WalkReportRet; each keeps its earlier value when the reply leaves that element out.
    ''' </summary>
    Public ReportTitle As String = ""
    Public ReportSubtitle As String = ""
    Public ReportBasisRs As qbReportBasis
    Public NumRows As Integer
    ''' <summary>
    ''' NumColumns also sets the colIDs of the three extra descriptors that WalkReportRet appends,
    ''' as NumColumns + 1, + 2 and + 3.
    ''' </summary>
    Public NumColumns As Integer
    Public NumColTitleRows As Integer

#End Region
#Region "Declares QuickBooks Add Edit Atributes"
    Public ReportGroup As qbReportByGroup
    ''' <summary>
    ''' ReportType selects the XML tag family used both to name the request aggregate and to find
    ''' the reply element; ReportName supplies the value of the type element inside the request.
    ''' </summary>
    Public ReportType As qbReportType
    Public ReportName As qbReportName
    ''' <summary>
    ''' Options read by BuildXml_RqReport; most are written only when the matching Allows flag is
    ''' set and the option differs from its "not set" value.
    ''' </summary>
    Public ReportFilters As New ReportFilter
#End Region
#Region "Declares Application Atributes"
    ''' <summary>
    ''' ReportDisplayName labels log entries, status text and recorded errors; DatabaseTableName is
    ''' the table that every INSERT targets.
    ''' </summary>
    Public ReportDisplayName As String = ""
    Public DatabaseTableName As String = ""
#End Region
#Region "Controls atributes that are allowed for report"
    ''' <summary>
    ''' Each flag gates one block in BuildXml_RqReport: when false, that filter or option is never
    ''' written, whatever ReportFilters holds.
    ''' </summary>
    Public AllowsReportAccountFilter As Boolean
    Public AllowsReportEntityFilter As Boolean
    Public AllowsReportItemFilter As Boolean
    Public AllowsReportClassFilter As Boolean
    Public AllowsReportTxnTypeFilter As Boolean
    Public AllowsReportDetailLevelFilter As Boolean
    Public AllowsReportPostingStatusFilter As Boolean
    Public AllowsIncludeColumn As Boolean
    Public AllowsIncludeAccounts As Boolean
    Public AllowsIncludeSubcolumns As Boolean
    Public AllowsReportAsOf As Boolean
    Public AllowsBudgetCriterion As Boolean
    Public AllowsSummarizeBudgetColumnsBy As Boolean
    Public AllowsSummarizeBudgetRowsBy As Boolean
    Public AllowsSummarizeRowsBy As Boolean
    Public AllowsSummarizeColumnsBy As Boolean
    Public AllowsReportBasis As Boolean
    Public AllowsReportCalendar As Boolean
    Public AllowsReturnRows As Boolean
    Public AllowsReturnColumns As Boolean

#End Region
    ''' <summary>
    ''' Column descriptors from the reply in reply order, followed by three for RowCategory,
    ''' RowDataType and RowDataValue. The insert methods look up a cell's column at index colID - 1,
    ''' so list position must match colID.
    ''' </summary>
    Public columnDescList As New List(Of ReportColumn)
    ''' <summary>
    ''' Parsed rows; WalkReportRet replaces this object for each ReportRet it reads, and the insert
    ''' methods then read from it.
    ''' </summary>
    Public reportData As New ReportData
    ''' <summary>
    ''' Runs a whole report load. Returns True only when the status code is "0" and the database
    ''' steps are reached, even if some single inserts fail, because those are logged and skipped. A
    ''' cancel, an empty reply, a nonzero status or an exception returns False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating " + ReportDisplayName + " Report.", gMyName, False)
            RaiseEvent StatusEvent("Populating " + ReportDisplayName + " Report.")

            ' The report type's XML tag, which BuildXml_RqReport and WalkReportQueryRs derive the
            ' same way to name the QueryRq and QueryRs elements.
            Dim EnumXMLListTag As String

            ' Resets the shared progress counter, so the RecordEvent counts for this report start
            ' again at 1.
            gRecordSent = 0

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is checked between stages: here before any request, again after the
            ' reply and after parsing, and once per row during the inserts.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' Builds and sends the request. On any failure it leaves gResponse empty and puts the
            ' exception text in gResponseQBError, which the check below reports.
            Call SendReportRqToQB()
            EnumXMLListTag = gEnum.GetQBEnumByEnumType(EnumType.qbReportType).GetEnumXMLtagByCode(Me.ReportType)

            ' An empty reply means the send failed or returned nothing; the request XML is saved
            ' with the error so the failing query can be traced.
            If gResponse = "" Then
                TraceErrorSave(ReportDisplayName, "Rq: " + gXmlBuilder.GetXmlRequest + ". Rs: " + gResponseQBError)
                glog.LogEntry(gError, ReportDisplayName + ": " + gResponseQBError, gMyName, False)
                Return False
            End If

            GetAttributes(EnumXMLListTag)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, ReportDisplayName + ": " + gResponseQBError, gMyName, False)
                Return False
            End If

            ' Only status "0" takes the success path; any other code falls through to the logging
            ' below and ends in False.
            If gStatusCode = "0" Then
                TraceQuickBooksRefreshSave(ReportDisplayName)
                ' Parses gResponse into columnDescList and reportData. Its errors are logged
                ' inside it, so the run goes on with whatever was parsed.
                Call WalkReportQueryRs()
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The table is created before any insert because every insert targets
                ' DatabaseTableName.
                Call CreateReportTable()
                RaiseEvent StatusEvent("Sending records to database")
                ' Opened before sending because each insert method attaches its command to the
                ' shared connection for its type: oConnSQL, oConnAccess, oConnMySQL or
                ' oConnOracle.
                OpenDatabaseConnection()
                Call SendReportDataToDatabase()
                Return True
            Else
                ' Matched by exact text: this one message is logged as a warning for an empty or
                ' unsupported report, and every other nonzero status is logged as an error.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, ReportDisplayName + " is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                Else
                    glog.LogEntry(gError, "Error Populating report " + ReportDisplayName + " Table. " + gStatusMessage, gMyName, False)
                End If
            End If
            Return False
        Catch ex As Exception
            ' Any exception from the steps above is logged, recorded through NewError and turned
            ' into False, so callers never see it thrown.
            glog.LogEntry(gError, "Error Populating " + ReportDisplayName + "  Report. " + ex.Message, gMyName, False)
            NewError(ReportDisplayName, "Populating", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Dispatches table creation by database type, and Azure shares the SQL Server
    ''' path. An unlisted type does nothing. Exceptions are logged and swallowed, so Populate still
    ''' goes on to send rows after a failed create.
    ''' </summary>
    Private Sub CreateReportTable()
        Try
            With gDatabaseSchema.DbType
                Select Case gDatabaseSchema.DbType
                    Case Enumerations.DatabaseType.Access
                        CreateReportTableAccess()
                    Case Enumerations.DatabaseType.SQLServer
                        CreateReportTableSqlServer()
                    Case Enumerations.DatabaseType.Azure
                        CreateReportTableSqlServer()
                    Case Enumerations.DatabaseType.MySQL
                        CreateReportTableMySQLServer()
                    Case Enumerations.DatabaseType.Oracle
                        CreateReportTableOracle()
                End Select
            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CreateReportTable. " + ReportDisplayName, gMyName, False)
            NewError(ReportDisplayName, "CreateReportTable", ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Picks the insert routine by gDatabaseSchema.DbType with the same mapping as table creation.
    ''' Azure reuses the SQL Server routine, and an unlisted type sends no rows.
    ''' </summary>
    Private Sub SendReportDataToDatabase()
        Try


            With gDatabaseSchema.DbType
                Select Case gDatabaseSchema.DbType
                    Case Enumerations.DatabaseType.Access
                        SendReportDataToDatabaseAccess()
                    Case Enumerations.DatabaseType.SQLServer
                        SendReportDataToDatabaseSqlServer()
                    Case Enumerations.DatabaseType.Azure
                        SendReportDataToDatabaseSqlServer()
                    Case Enumerations.DatabaseType.MySQL
                        SendReportDataToDatabaseMySQLServer()
                    Case Enumerations.DatabaseType.Oracle
                        SendReportDataToDatabaseOracle()
                End Select
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SendReportDataToDatabase. " + ReportDisplayName, gMyName, False)
            NewError(ReportDisplayName, "SendReportDataToDatabase", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Inserts each parsed row with one parameterised INSERT. Text rows write only RowCategory and
    ''' RowDataValue. Other rows write one field per cell, named from that cell's descriptor, and
    ''' then RowCategory, RowDataType and RowDataValue. A row that fails is logged and skipped, so
    ''' later rows still go in, and a cancel exits between rows.
    ''' </summary>
    Private Sub SendReportDataToDatabaseSqlServer()
        Dim _InsertQuery As String = ""
        Dim _InsertQuery1 As String = ""
        Dim _InsertQuery2 As String = ""
        Dim _columnName As String = ""
        Dim _Temp As String = ""
        Dim _FirstColumn As Boolean = False

        ' The progress total is the full row count, including text rows.
        gtotalRecord = reportData.rows.Count
        Try
            For Each row As ReportRow In reportData.rows
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before the insert is tried, so failed rows also advance the progress
                ' count.
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                _InsertQuery1 = ""
                _InsertQuery2 = ""

                _InsertQuery = "INSERT INTO " + DatabaseTableName + " ( "

                ' A new command for each row keeps parameters from earlier rows out of this
                ' statement.
                commandSQL = New SqlClient.SqlCommand
                commandSQL.Parameters.Clear()

                ' Text rows have no cells, so no per-column fields and no RowDataType are written
                ' for them.
                If row.rowCategory = qbRowCategory.TextRow Then
                    With commandSQL
                        ' The category is stored as its enum description text, not as the numeric
                        ' code.
                        .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(row.rowCategory))
                        _InsertQuery1 = _InsertQuery1 + "RowCategory"
                        _InsertQuery2 = _InsertQuery2 + "@RowCategory"
                        .Parameters.AddWithValue("@RowDataValue", row.rowValue)
                        _InsertQuery1 = _InsertQuery1 + ",RowDataValue"
                        _InsertQuery2 = _InsertQuery2 + ",@RowDataValue"
                    End With
                Else
                    ' Worked example: if CorrectFieldName returns A and B for the descriptors of
                    ' the cells with colID 1 and 2, the column list becomes
                    ' "A,B,RowCategory,RowDataType,RowDataValue", the values list uses the same
                    ' names prefixed with "@", and each name is bound to its cell's value.
                    For Each col As ReportColumn In row.coldata
                        ' colID is 1-based, so colID - 1 is the descriptor's index. An untyped
                        ' descriptor supplies its title text as the field name, and a typed one
                        ' supplies its type's description. A colID outside the list throws and is
                        ' caught by the outer catch, which ends the whole send.
                        If columnDescList(col.colID - 1).colType = qbReportColType.None Then
                            _columnName = CorrectFieldName(columnDescList(col.colID - 1).colValue, False)
                        Else
                            _columnName = CorrectFieldName(gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumDescriptionByCode(columnDescList(col.colID - 1).colType), False)
                        End If
                        With commandSQL
                            .Parameters.AddWithValue("@" + _columnName, col.colValue)
                            ' _Temp is empty before the first cell and "," after it, so separators
                            ' fall only between names.
                            _InsertQuery1 = _InsertQuery1 + _Temp + _columnName
                            _InsertQuery2 = _InsertQuery2 + _Temp + "@" + _columnName
                            _FirstColumn = True
                            If _FirstColumn = True Then
                                _Temp = ","
                            End If
                        End With
                    Next
                    ' These three fields always follow the cells, in the same order in both the
                    ' column list and the values list.
                    With commandSQL
                        .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(row.rowCategory))
                        _InsertQuery1 = _InsertQuery1 + ",RowCategory"
                        _InsertQuery2 = _InsertQuery2 + ",@RowCategory"
                        .Parameters.AddWithValue("@RowDataType", gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(row.rowType))
                        _InsertQuery1 = _InsertQuery1 + ",RowDataType"
                        _InsertQuery2 = _InsertQuery2 + ",@RowDataType"
                        .Parameters.AddWithValue("@RowDataValue", row.rowValue)
                        _InsertQuery1 = _InsertQuery1 + ",RowDataValue"
                        _InsertQuery2 = _InsertQuery2 + ",@RowDataValue"
                    End With
                End If

                ' Example result: "INSERT INTO T ( A,B,RowCategory,RowDataType,RowDataValue )
                ' VALUES ( @A,@B,@RowCategory,@RowDataType,@RowDataValue )", where T is
                ' DatabaseTableName.
                _InsertQuery = _InsertQuery + _InsertQuery1 + " ) VALUES ( " + _InsertQuery2 + " )"
                commandSQL.Connection = oConnSQL
                commandSQL.CommandType = System.Data.CommandType.Text
                commandSQL.CommandText = _InsertQuery
                ' The inner catch keeps one bad row from stopping the load. It resets the
                ' separator state before Continue For so that the next row's column list does not
                ' start with a comma.
                Try
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                Catch exc As Exception
                    commandSQL.Dispose()
                    _Temp = ""
                    _FirstColumn = False
                    glog.LogEntry(gError, exc.Message + ". Method: SendReportDataToDatabaseSqlServer. Query: " + _InsertQuery, gMyName, False)
                    Continue For
                End Try
                ' The same reset after a successful insert, for the same reason.
                _Temp = ""
                _FirstColumn = False
            Next


        Catch ex As Exception
            ' Reached only by errors outside a single insert, such as a failed descriptor lookup;
            ' the remaining rows are then not sent.
            glog.LogEntry(gError, ex.Message + ". Method: SendReportDataToDatabaseSqlServer. Query: " + _InsertQuery, gMyName, False)
            NewError(ReportDisplayName, "SendReportDataToDatabaseSqlServer", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds each row's INSERT the same way as the SQL Server routine, but uses the OleDb command
    ''' and the Access connection.
    ''' </summary>
    Private Sub SendReportDataToDatabaseAccess()
        Dim _InsertQuery As String = ""
        Dim _InsertQuery1 As String = ""
        Dim _InsertQuery2 As String = ""
        Dim _columnName As String = ""
        Dim _Temp As String = ""
        Dim _FirstColumn As Boolean = False

        gtotalRecord = reportData.rows.Count
        Try
            For Each row As ReportRow In reportData.rows
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                _InsertQuery1 = ""
                _InsertQuery2 = ""

                _InsertQuery = "INSERT INTO " + DatabaseTableName + " ( "

                ' OleDb binds parameters by position, not by name, so each AddWithValue below must
                ' stay in the same order as its placeholder in the values list. The build order
                ' here keeps them aligned.
                commandAccess = New OleDb.OleDbCommand
                commandAccess.Parameters.Clear()

                If row.rowCategory = qbRowCategory.TextRow Then
                    With commandAccess
                        .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(row.rowCategory))
                        _InsertQuery1 = _InsertQuery1 + "RowCategory"
                        _InsertQuery2 = _InsertQuery2 + "@RowCategory"
                        .Parameters.AddWithValue("@RowDataValue", row.rowValue)
                        _InsertQuery1 = _InsertQuery1 + ",RowDataValue"
                        _InsertQuery2 = _InsertQuery2 + ",@RowDataValue"
                    End With
                Else
                    For Each col As ReportColumn In row.coldata
                        If columnDescList(col.colID - 1).colType = qbReportColType.None Then
                            _columnName = CorrectFieldName(columnDescList(col.colID - 1).colValue, False)
                        Else
                            _columnName = CorrectFieldName(gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumDescriptionByCode(columnDescList(col.colID - 1).colType), False)
                        End If
                        With commandAccess
                            .Parameters.AddWithValue("@" + _columnName, col.colValue)
                            _InsertQuery1 = _InsertQuery1 + _Temp + _columnName
                            _InsertQuery2 = _InsertQuery2 + _Temp + "@" + _columnName
                            _FirstColumn = True
                            If _FirstColumn = True Then
                                _Temp = ","
                            End If
                        End With
                    Next
                    With commandAccess
                        .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(row.rowCategory))
                        _InsertQuery1 = _InsertQuery1 + ",RowCategory"
                        _InsertQuery2 = _InsertQuery2 + ",@RowCategory"
                        .Parameters.AddWithValue("@RowDataType", gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(row.rowType))
                        _InsertQuery1 = _InsertQuery1 + ",RowDataType"
                        _InsertQuery2 = _InsertQuery2 + ",@RowDataType"
                        .Parameters.AddWithValue("@RowDataValue", row.rowValue)
                        _InsertQuery1 = _InsertQuery1 + ",RowDataValue"
                        _InsertQuery2 = _InsertQuery2 + ",@RowDataValue"
                    End With
                End If

                _InsertQuery = _InsertQuery + _InsertQuery1 + " ) VALUES ( " + _InsertQuery2 + " )"
                commandAccess.Connection = oConnAccess
                commandAccess.CommandType = CommandType.Text
                commandAccess.CommandText = _InsertQuery
                Try
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                Catch exc As Exception
                    commandAccess.Dispose()
                    _Temp = ""
                    _FirstColumn = False
                    glog.LogEntry(gError, exc.Message + ". Method: SendReportDataToDatabaseAccess. Query: " + _InsertQuery, gMyName, False)
                    Continue For
                End Try
                _Temp = ""
                _FirstColumn = False
            Next


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SendReportDataToDatabaseAccess. Query: " + _InsertQuery, gMyName, False)
            NewError(ReportDisplayName, "SendReportDataToDatabaseAccess", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds each row's INSERT the same way as the SQL Server routine, with MySqlCommand and the
    ''' MySQL connection; the placeholders keep the "@" prefix.
    ''' </summary>
    Private Sub SendReportDataToDatabaseMySQLServer()
        Dim _InsertQuery As String = ""
        Dim _InsertQuery1 As String = ""
        Dim _InsertQuery2 As String = ""
        Dim _columnName As String = ""
        Dim _Temp As String = ""
        Dim _FirstColumn As Boolean = False

        gtotalRecord = reportData.rows.Count
        Try
            For Each row As ReportRow In reportData.rows
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                _InsertQuery1 = ""
                _InsertQuery2 = ""

                _InsertQuery = "INSERT INTO " + DatabaseTableName + " ( "

                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                commandMySQL.Parameters.Clear()

                If row.rowCategory = qbRowCategory.TextRow Then
                    With commandMySQL
                        .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(row.rowCategory))
                        _InsertQuery1 = _InsertQuery1 + "RowCategory"
                        _InsertQuery2 = _InsertQuery2 + "@RowCategory"
                        .Parameters.AddWithValue("@RowDataValue", row.rowValue)
                        _InsertQuery1 = _InsertQuery1 + ",RowDataValue"
                        _InsertQuery2 = _InsertQuery2 + ",@RowDataValue"
                    End With
                Else
                    For Each col As ReportColumn In row.coldata
                        If columnDescList(col.colID - 1).colType = qbReportColType.None Then
                            _columnName = CorrectFieldName(columnDescList(col.colID - 1).colValue, False)
                        Else
                            _columnName = CorrectFieldName(gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumDescriptionByCode(columnDescList(col.colID - 1).colType), False)
                        End If
                        With commandMySQL
                            .Parameters.AddWithValue("@" + _columnName, col.colValue)
                            _InsertQuery1 = _InsertQuery1 + _Temp + _columnName
                            _InsertQuery2 = _InsertQuery2 + _Temp + "@" + _columnName
                            _FirstColumn = True
                            If _FirstColumn = True Then
                                _Temp = ","
                            End If
                        End With
                    Next
                    With commandMySQL
                        .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(row.rowCategory))
                        _InsertQuery1 = _InsertQuery1 + ",RowCategory"
                        _InsertQuery2 = _InsertQuery2 + ",@RowCategory"
                        .Parameters.AddWithValue("@RowDataType", gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(row.rowType))
                        _InsertQuery1 = _InsertQuery1 + ",RowDataType"
                        _InsertQuery2 = _InsertQuery2 + ",@RowDataType"
                        .Parameters.AddWithValue("@RowDataValue", row.rowValue)
                        _InsertQuery1 = _InsertQuery1 + ",RowDataValue"
                        _InsertQuery2 = _InsertQuery2 + ",@RowDataValue"
                    End With
                End If

                _InsertQuery = _InsertQuery + _InsertQuery1 + " ) VALUES ( " + _InsertQuery2 + " )"
                commandMySQL.Connection = oConnMySQL
                commandMySQL.CommandType = CommandType.Text
                commandMySQL.CommandText = _InsertQuery
                Try
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                Catch exc As Exception
                    commandMySQL.Dispose()
                    _Temp = ""
                    _FirstColumn = False
                    glog.LogEntry(gError, exc.Message + ". Method: SendReportDataToDatabaseMySQLServer. Query: " + _InsertQuery, gMyName, False)
                    Continue For
                End Try
                _Temp = ""
                _FirstColumn = False
            Next


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SendReportDataToDatabaseMySQLServer. Query: " + _InsertQuery, gMyName, False)
            NewError(ReportDisplayName, "SendReportDataToDatabaseMySQLServer", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds each row's INSERT the same way as the SQL Server routine, but with Oracle colon
    ''' placeholders. The parameter is named without a prefix, and the values list uses ":" plus
    ''' that name, such as ":RowCategory".
    ''' </summary>
    Private Sub SendReportDataToDatabaseOracle()
        Dim _InsertQuery As String = ""
        Dim _InsertQuery1 As String = ""
        Dim _InsertQuery2 As String = ""
        Dim _columnName As String = ""
        Dim _Temp As String = ""
        Dim _FirstColumn As Boolean = False

        gtotalRecord = reportData.rows.Count
        Try
            For Each row As ReportRow In reportData.rows
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                _InsertQuery1 = ""
                _InsertQuery2 = ""

                _InsertQuery = "INSERT INTO " + DatabaseTableName + " ( "

                commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                commandOracle.Parameters.Clear()

                If row.rowCategory = qbRowCategory.TextRow Then
                    With commandOracle
                        ' Parameters are added in the same order as their placeholders, so they
                        ' line up whether the command binds by position or by name.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(row.rowCategory)))
                        _InsertQuery1 = _InsertQuery1 + "RowCategory"
                        _InsertQuery2 = _InsertQuery2 + ":RowCategory"
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowDataValue", row.rowValue))
                        _InsertQuery1 = _InsertQuery1 + ",RowDataValue"
                        _InsertQuery2 = _InsertQuery2 + ",:RowDataValue"
                    End With
                Else
                    For Each col As ReportColumn In row.coldata
                        If columnDescList(col.colID - 1).colType = qbReportColType.None Then
                            _columnName = CorrectFieldName(columnDescList(col.colID - 1).colValue, False)
                        Else
                            _columnName = CorrectFieldName(gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumDescriptionByCode(columnDescList(col.colID - 1).colType), False)
                        End If
                        With commandOracle
                            ' The parameter name is the corrected column name itself, matching the
                            ' ":" placeholder written just below.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter(_columnName, col.colValue))
                            _InsertQuery1 = _InsertQuery1 + _Temp + _columnName
                            _InsertQuery2 = _InsertQuery2 + _Temp + ":" + _columnName
                            _FirstColumn = True
                            If _FirstColumn = True Then
                                _Temp = ","
                            End If
                        End With
                    Next
                    With commandOracle
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(row.rowCategory)))
                        _InsertQuery1 = _InsertQuery1 + ",RowCategory"
                        _InsertQuery2 = _InsertQuery2 + ",:RowCategory"
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowDataType", gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(row.rowType)))
                        _InsertQuery1 = _InsertQuery1 + ",RowDataType"
                        _InsertQuery2 = _InsertQuery2 + ",:RowDataType"
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowDataValue", row.rowValue))
                        _InsertQuery1 = _InsertQuery1 + ",RowDataValue"
                        _InsertQuery2 = _InsertQuery2 + ",:RowDataValue"
                    End With
                End If

                _InsertQuery = _InsertQuery + _InsertQuery1 + " ) VALUES ( " + _InsertQuery2 + " )"
                commandOracle.Connection = oConnOracle
                commandOracle.CommandType = CommandType.Text
                commandOracle.CommandText = _InsertQuery
                Try
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                Catch exc As Exception
                    commandOracle.Dispose()
                    _Temp = ""
                    _FirstColumn = False
                    glog.LogEntry(gError, exc.Message + ". Method: SendReportDataToDatabaseOracle. Query: " + _InsertQuery, gMyName, False)
                    Continue For
                End Try
                _Temp = ""
                _FirstColumn = False
            Next


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SendReportDataToDatabaseOracle. Query: " + _InsertQuery, gMyName, False)
            NewError(ReportDisplayName, "SendReportDataToDatabaseOracle", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Creates a fresh shared builder, fills it through BuildXml_RqReport and sends it, storing the
    ''' reply in gResponse.
    ''' </summary>
    Private Sub SendReportRqToQB()
        Try
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            Call BuildXml_RqReport()
            ' Cleared before the send, so a send that throws cannot leave the previous report's
            ' reply in place.
            gResponse = ""
            gResponse = gXmlBuilder.NewSendRequest()
        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request. Report: " + ReportDisplayName + "." + ex.Message, gMyName, False)
            NewError(ReportDisplayName, "SendReportRqToQB", "Response: " + gResponse + ex.Message)
            gResponseQBError = ex.Message
            gResponse = ""
        End Try

    End Sub
    ''' <summary>
    ''' Writes the report query aggregate into gXmlBuilder: the type element, then the period or
    ''' date macro, then each allowed filter and option in this fixed order. An option is written
    ''' only when its Allows flag is set and its value differs from that option's "not set" value,
    ''' so a filter left at its default is left out of the request. Errors are logged, and whatever
    ''' was already written stays in the builder.
    ''' </summary>
    Private Sub BuildXml_RqReport()
        Try
            Dim EnumXMLListTag As String
            EnumXMLListTag = gEnum.GetQBEnumByEnumType(EnumType.qbReportType).GetEnumXMLtagByCode(ReportType)
            Dim XMLBuilder As XMLBLDR = gXmlBuilder
            With XMLBuilder
                ' The aggregate name is the report type's tag plus "QueryRq"; the closing call at
                ' the end must use the same name.
                .OpenAggregateOnly(EnumXMLListTag + "QueryRq")

                .CreateElement(EnumXMLListTag + "Type", gEnum.GetQBEnumByEnumType(EnumType.qbReportName).GetEnumXMLtagByCode(ReportName))

                ' With no date macro an explicit period is sent instead. Each bound is written
                ' only when QBFormatDate gives non-empty text, so the period can hold one date,
                ' both dates or none.
                If ReportFilters.ReportDateMacro = qbReportDateMacro.None Then
                    .OpenAggregateOnly("ReportPeriod")
                    If .QBFormatDate(ReportFilters.FromReportDate) <> "" Then
                        .CreateElement("FromReportDate", .QBFormatDate(ReportFilters.FromReportDate))
                    End If
                    If .QBFormatDate(ReportFilters.ToReportDate) <> "" Then
                        .CreateElement("ToReportDate", .QBFormatDate(ReportFilters.ToReportDate))
                    End If
                    .EndAggregate("ReportPeriod")
                Else
                    .CreateElement("ReportDateMacro", gEnum.GetQBEnumByEnumType(EnumType.qbReportDateMacro).GetEnumXMLtagByCode(ReportFilters.ReportDateMacro))
                End If
                If AllowsReportAccountFilter = True Then
                    ' A type filter takes precedence over a list of names: the FullName list is
                    ' sent only when no account type is chosen and the list is not empty. The
                    ' entity and item blocks follow the same rule.
                    If ReportFilters.AccountTypeFilter <> qbAccountTypeFilter.qbNone Then
                        .OpenAggregateOnly("ReportAccountFilter")
                        .CreateElement("AccountTypeFilter", gEnum.GetQBEnumByEnumType(EnumType.qbAccountTypeFilter).GetEnumXMLtagByCode(ReportFilters.AccountTypeFilter))
                        .EndAggregate("ReportAccountFilter")
                    Else
                        If ReportFilters.AccountFullNameList.Count > 0 Then
                            .OpenAggregateOnly("ReportAccountFilter")
                            For Each accountfullname As String In ReportFilters.AccountFullNameList
                                .CreateElement("FullName", accountfullname)
                            Next
                            .EndAggregate("ReportAccountFilter")
                        End If
                    End If
                End If

                If AllowsReportEntityFilter = True Then
                    If ReportFilters.EntityTypeFilter <> qbEntityTypeFilter.qbNone Then
                        .OpenAggregateOnly("ReportEntityFilter")
                        .CreateElement("EntityTypeFilter", gEnum.GetQBEnumByEnumType(EnumType.qbEntityTypeFilter).GetEnumXMLtagByCode(ReportFilters.EntityTypeFilter))
                        .EndAggregate("ReportEntityFilter")
                    Else
                        If ReportFilters.EntityFullNameList.Count > 0 Then
                            .OpenAggregateOnly("ReportEntityFilter")
                            For Each entityfullname As String In ReportFilters.EntityFullNameList
                                .CreateElement("FullName", entityfullname)
                            Next
                            .EndAggregate("ReportEntityFilter")
                        End If
                    End If
                End If
                If AllowsReportItemFilter = True Then
                    ' For items, the "no type chosen" value is All, not qbNone.
                    If ReportFilters.ItemTypeFilter <> qbItemTypeFilter.All Then
                        .OpenAggregateOnly("ReportItemFilter")
                        .CreateElement("ItemTypeFilter", gEnum.GetQBEnumByEnumType(EnumType.qbItemTypeFilter).GetEnumXMLtagByCode(ReportFilters.ItemTypeFilter))
                        .EndAggregate("ReportItemFilter")
                    Else
                        If ReportFilters.ItemFullNameList.Count > 0 Then
                            .OpenAggregateOnly("ReportItemFilter")
                            For Each itemfullname As String In ReportFilters.ItemFullNameList
                                .CreateElement("FullName", itemfullname)
                            Next
                            .EndAggregate("ReportItemFilter")
                        End If
                    End If
                End If
                If AllowsReportClassFilter = True Then
                    ' Class and transaction-type filters come only in list form, and an empty list
                    ' writes nothing.
                    If ReportFilters.ClassFullNameList.Count > 0 Then
                        .OpenAggregateOnly("ReportClassFilter")
                        For Each classfullname As String In ReportFilters.ClassFullNameList
                            .CreateElement("FullName", classfullname)
                        Next
                        .EndAggregate("ReportClassFilter")
                    End If
                End If

                If AllowsReportTxnTypeFilter = True Then
                    If ReportFilters.TxnTypeFilterList.Count > 0 Then
                        .OpenAggregateOnly("ReportTxnTypeFilter")
                        ' One TxnTypeFilter element is written per list entry, each converted from
                        ' its enum code to its XML tag.
                        For Each txntypelist As qbTxnTypeFilter In ReportFilters.TxnTypeFilterList
                            .CreateElement("TxnTypeFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTxnTypeFilter).GetEnumXMLtagByCode(txntypelist))
                        Next
                        .EndAggregate("ReportTxnTypeFilter")
                    End If
                End If
                If AllowsReportDetailLevelFilter = True Then
                    ' Written whenever allowed, with no "not set" check, so
                    ' ReportDetailLevelFilter always supplies a value here.
                    .CreateElement("ReportDetailLevelFilter", gEnum.GetQBEnumByEnumType(EnumType.qbReportDetailLevelFilter).GetEnumXMLtagByCode(ReportFilters.ReportDetailLevelFilter))
                End If
                If AllowsReportPostingStatusFilter = True Then
                    ' qbNoPostingCriterion acts as the "not set" value for the posting status.
                    If ReportFilters.ReportPostingStatusFilter <> qbReportPostingStatusFilter.qbNoPostingCriterion Then
                        .CreateElement("ReportPostingStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbReportPostingStatusFilter).GetEnumXMLtagByCode(ReportFilters.ReportPostingStatusFilter))
                    End If
                End If
                If AllowsIncludeColumn = True Then
                    ' One IncludeColumn element per entry, in list order; an empty list writes
                    ' none.
                    For Each includecolumn As qbIncludeColumn In ReportFilters.IncludeColumn
                        .CreateElement("IncludeColumn", gEnum.GetQBEnumByEnumType(EnumType.qbIncludeColumn).GetEnumXMLtagByCode(includecolumn))
                    Next
                End If
                If AllowsIncludeAccounts = True Then
                    If ReportFilters.IncludeAccounts <> qbIncludeAccounts.qbNone Then
                        .CreateElement("IncludeAccounts", gEnum.GetQBEnumByEnumType(EnumType.qbIncludeAccounts).GetEnumXMLtagByCode(ReportFilters.IncludeAccounts))
                    End If
                End If
                If AllowsReportAsOf = True Then
                    Dim _asof As String = ""
                    ' The element name for the as-of value depends on the report type: aging
                    ' reports use ReportAgingAsOf, while the income statement, accounting and
                    ' balance sheet types use ReportOpenBalanceAsOf.
                    Select Case ReportType
                        Case qbReportType.AGED_RECEIVABLE_OR_PAYABLE
                            _asof = "ReportAgingAsOf"
                        Case qbReportType.IncomeStatement
                            _asof = "ReportOpenBalanceAsOf"
                        Case qbReportType.AccountingReports
                            _asof = "ReportOpenBalanceAsOf"
                        Case qbReportType.BalanceSheet
                            _asof = "ReportOpenBalanceAsOf"
                        Case qbReportType.BUDGET_OVERVIEW
                        Case qbReportType.TaxReports
                    End Select
                    ' A ReportAsOf of 0 counts as not set.
                    If ReportFilters.ReportAsOf <> 0 Then
                        .CreateElement(_asof, gEnum.GetQBEnumByEnumType(EnumType.qbReportAsOf).GetEnumXMLtagByCode(ReportFilters.ReportAsOf))
                    End If
                End If
                If AllowsIncludeSubcolumns = True Then
                    ' Only a true value is written; false writes nothing.
                    If ReportFilters.IncludeSubcolumns = True Then
                        .CreateElement("IncludeSubcolumns", .QBFormatBoolean(ReportFilters.IncludeSubcolumns))
                    End If
                End If
                ' FiscalYear depends on the budget overview type rather than on an Allows flag.
                If ReportType = qbReportType.BUDGET_OVERVIEW Then
                    .CreateElement("FiscalYear", ReportFilters.FiscalYear)
                End If
                If AllowsBudgetCriterion = True Then
                    If ReportFilters.BudgetCriterion <> qbBudgetCriterion.qbNone Then
                        .CreateElement("BudgetCriterion", gEnum.GetQBEnumByEnumType(EnumType.qbBudgetCriterion).GetEnumXMLtagByCode(ReportFilters.BudgetCriterion))
                    End If
                End If
                If AllowsSummarizeBudgetColumnsBy = True Then
                    If ReportFilters.SummarizeBudgetColumnsBy <> qbSummarizeBudgetColumnsBy.qbNone Then
                        .CreateElement("SummarizeBudgetColumnsBy", gEnum.GetQBEnumByEnumType(EnumType.qbSummarizeBudgetColumnsBy).GetEnumXMLtagByCode(ReportFilters.SummarizeBudgetColumnsBy))
                    End If
                End If
                If AllowsSummarizeBudgetRowsBy = True Then
                    If ReportFilters.SummarizeBudgetRowsBy <> qbSummarizeBudgetRowsBy.qbNone Then
                        .CreateElement("SummarizeBudgetRowsBy", gEnum.GetQBEnumByEnumType(EnumType.qbSummarizeBudgetRowsBy).GetEnumXMLtagByCode(ReportFilters.SummarizeBudgetRowsBy))
                    End If
                End If
                If AllowsSummarizeRowsBy = True Then
                    If ReportFilters.SummarizeRowsBy <> qbSummarizeColumnsRowsBy.qbNone Then
                        .CreateElement("SummarizeRowsBy", gEnum.GetQBEnumByEnumType(EnumType.qbSummarizeColumnsRowsBy).GetEnumXMLtagByCode(ReportFilters.SummarizeRowsBy))
                    End If
                End If
                If AllowsSummarizeColumnsBy = True Then
                    If ReportFilters.SummarizeColumnsBy <> qbSummarizeColumnsRowsBy.qbNone Then
                        .CreateElement("SummarizeColumnsBy", gEnum.GetQBEnumByEnumType(EnumType.qbSummarizeColumnsRowsBy).GetEnumXMLtagByCode(ReportFilters.SummarizeColumnsBy))
                    End If
                End If
                If AllowsReportBasis = True Then
                    ' As with ReportAsOf, 0 means that no basis is requested.
                    If ReportFilters.ReportBasis <> 0 Then
                        .CreateElement("ReportBasis", gEnum.GetQBEnumByEnumType(EnumType.qbReportBasis).GetEnumXMLtagByCode(ReportFilters.ReportBasis))
                    End If
                End If
                If AllowsReportCalendar = True Then
                    ' qbUndefined acts as the "not set" value for the calendar; for ReturnRows and
                    ' ReturnColumns below, qbAll plays that role.
                    If ReportFilters.ReportCalendar <> qbReportCalendar.qbUndefined Then
                        .CreateElement("ReportCalendar", gEnum.GetQBEnumByEnumType(EnumType.qbReportCalendar).GetEnumXMLtagByCode(ReportFilters.ReportCalendar))
                    End If
                End If
                If AllowsReturnRows = True Then
                    If ReportFilters.ReturnRows <> qbReturnColumnsRows.qbAll Then
                        .CreateElement("ReturnRows", gEnum.GetQBEnumByEnumType(EnumType.qbReturnColumnsRows).GetEnumXMLtagByCode(ReportFilters.ReturnRows))
                    End If
                End If
                If AllowsReturnColumns = True Then
                    If ReportFilters.ReturnColumns <> qbReturnColumnsRows.qbAll Then
                        .CreateElement("ReturnColumns", gEnum.GetQBEnumByEnumType(EnumType.qbReturnColumnsRows).GetEnumXMLtagByCode(ReportFilters.ReturnColumns))
                    End If
                End If
                .EndAggregate(EnumXMLListTag + "QueryRq")
            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_RqReport. " + ReportDisplayName, gMyName, False)
            NewError(ReportDisplayName, "BuildXml_RqReport", ex.Message)
        End Try




    End Sub
    ''' <summary>
    ''' Parses a report query reply. A caller may pass the XML directly; an empty argument, as from
    ''' Populate, means gResponse is used. The method sets gResponseNode and the status globals,
    ''' then hands each ReportRet to WalkReportRet, logging any error instead of throwing it.
    ''' </summary>
    Private Sub WalkReportQueryRs(Optional ByVal _response As String = "")

        Try
            glog.LogEntry(gInfo, "Parsing " + ReportDisplayName + " Response.", gMyName, False)
            Dim XMLdoc As New Xml.XmlDocument
            ' With no resolver, the parser fetches no external DTDs or entities named in the
            ' reply.
            XMLdoc.XmlResolver = Nothing
            If _response <> "" Then
                XMLdoc.LoadXml(_response)
            Else
                XMLdoc.LoadXml(gResponse)
            End If
            Dim EnumXMLListTag As String
            EnumXMLListTag = gEnum.GetQBEnumByEnumType(EnumType.qbReportType).GetEnumXMLtagByCode(Me.ReportType)

            Dim oNodesList As Xml.XmlNodeList

            oNodesList = XMLdoc.GetElementsByTagName(EnumXMLListTag + "QueryRs")
            ' Exactly one matching response element is required; with none or several, the status
            ' globals keep their old values and nothing is parsed.
            If oNodesList.Count = 1 Then
                gResponseNode = oNodesList.Item(0)
                Dim oAttrColl As Xml.XmlAttributeCollection = gResponseNode.Attributes
                ' A missing attribute makes GetNamedItem return Nothing, and reading Value then
                ' throws into the catch below.
                gStatusCode = oAttrColl.GetNamedItem("statusCode").Value
                gStatusSeverity = oAttrColl.GetNamedItem("statusSeverity").Value
                gStatusMessage = oAttrColl.GetNamedItem("statusMessage").Value
                ' Integer.Parse throws on a non-numeric code, which the catch logs. Negative codes
                ' stop here, while zero and positive codes go on to read the rows.
                If Integer.Parse(gStatusCode) < 0 Then
                    Exit Sub
                End If
                Dim ReportRet As Xml.XmlNodeList
                ' The "//" path searches the whole document from its root, not just below
                ' gResponseNode. WalkReportRet replaces columnDescList and reportData on each
                ' call, so only the last ReportRet's columns and rows remain afterwards.
                ReportRet = gResponseNode.SelectNodes("//ReportRet")
                For i As Integer = 0 To ReportRet.Count - 1
                    Dim oReportRetNode As Xml.XmlNode = ReportRet.Item(i)
                    Call WalkReportRet(oReportRetNode)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: WalkReportQueryRs. " + ReportDisplayName, gMyName, False)
            NewError(ReportDisplayName, "WalkReportQueryRs", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads one report result into the header fields, columnDescList and reportData. Descriptors
    ''' come from the ColDesc elements, rows come from the children of ReportData, and three fixed
    ''' descriptors are appended at the end. An exception is logged and leaves the lists as far as
    ''' they got.
    ''' </summary>
    Private Sub WalkReportRet(ByVal ReportRet As Xml.XmlNode)
        Try
            If ReportRet Is Nothing Then
                Exit Sub
            End If
            If Not ReportRet.SelectSingleNode("./ReportTitle") Is Nothing Then
                ReportTitle = ReportRet.SelectSingleNode("./ReportTitle").InnerText
            End If
            If Not ReportRet.SelectSingleNode("./ReportSubtitle") Is Nothing Then
                ReportSubtitle = ReportRet.SelectSingleNode("./ReportSubtitle").InnerText
            End If

            If Not ReportRet.SelectSingleNode("./ReportBasis") Is Nothing Then
                ' The reply's basis tag is mapped back to its enum code through the same enum
                ' table that the request uses.
                ReportBasisRs = gEnum.GetQBEnumByEnumType(EnumType.qbReportBasis).GetEnumCodeByXmlTag(ReportRet.SelectSingleNode("./ReportBasis").InnerText)
            End If
            If Not ReportRet.SelectSingleNode("./NumRows") Is Nothing Then
                ' A non-numeric count throws, which ends this ReportRet through the catch before
                ' any descriptors are read.
                NumRows = Integer.Parse(ReportRet.SelectSingleNode("./NumRows").InnerText)
            End If
            If Not ReportRet.SelectSingleNode("./NumColumns") Is Nothing Then
                NumColumns = Integer.Parse(ReportRet.SelectSingleNode("./NumColumns").InnerText)
            End If
            If Not ReportRet.SelectSingleNode("./NumColTitleRows") Is Nothing Then
                NumColTitleRows = Integer.Parse(ReportRet.SelectSingleNode("./NumColTitleRows").InnerText)
            End If
            ' Both lists start empty for each ReportRet, so nothing from an earlier result mixes
            ' in.
            columnDescList = New List(Of ReportColumn)
            reportData = New ReportData

            Dim ColDesc As Xml.XmlNodeList
            ColDesc = ReportRet.SelectNodes("./ColDesc")
            Dim ReportColumn As New ReportColumn

            If ColDesc IsNot Nothing Then
                For i As Integer = 0 To ColDesc.Count - 1
                    Dim _isEmpty As Boolean = False
                    ReportColumn = New ReportColumn
                    Dim _ColDesc As Xml.XmlNode
                    _ColDesc = ColDesc.Item(i)


                    Dim _ColDescAttr As Xml.XmlAttributeCollection = _ColDesc.Attributes
                    If _ColDescAttr.GetNamedItem("colID") IsNot Nothing Then
                        ' A descriptor without colID keeps the ReportColumn default; list
                        ' position, not this value, is what the insert methods rely on.
                        ReportColumn.colID = Integer.Parse(_ColDescAttr.GetNamedItem("colID").Value)
                    End If
                    If _ColDescAttr.GetNamedItem("dataType") IsNot Nothing Then
                        ' Whatever the dataType attribute says, a descriptor that has one is
                        ' stored as STRTYPE; one without it keeps the ReportColumn default.
                        ReportColumn.dataType = qbColumnsDataType.STRTYPE
                    End If
                    Dim _colTitle As Xml.XmlNodeList
                    _colTitle = _ColDesc.SelectNodes("./ColTitle")
                    If _colTitle IsNot Nothing Then
                        ' Only the first ColTitle is read, so for a title that spans several rows,
                        ' titleRow and value come from the first element.
                        Dim _colTitleNode As Xml.XmlNode = _colTitle.Item(0)
                        Dim _ColTitleAttr As Xml.XmlAttributeCollection = _colTitleNode.Attributes
                        If _ColTitleAttr.GetNamedItem("titleRow") IsNot Nothing Then
                            ReportColumn.titleRow = CInt(_ColTitleAttr.GetNamedItem("titleRow").Value)
                        End If
                        If _ColTitleAttr.GetNamedItem("value") IsNot Nothing Then
                            ReportColumn.colValue = _ColTitleAttr.GetNamedItem("value").Value
                        End If

                    End If
                    ' A missing ColType element makes InnerText throw on Nothing. The catch maps
                    ' that case, and any lookup that throws, to None, so the descriptor's title
                    ' later becomes its field name.
                    Try
                        ReportColumn.colType = gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumCodeByXmlTag(_ColDesc.SelectSingleNode("./ColType").InnerText)
                    Catch ex As Exception

                        ReportColumn.colType = qbReportColType.None
                    End Try

                    columnDescList.Add(ReportColumn)
                Next
            End If

            Dim ReportDataNode As Xml.XmlNode = ReportRet.SelectSingleNode("./ReportData")

            If ReportDataNode IsNot Nothing Then
                ' "*" takes every child element of ReportData in document order, so the rows in
                ' reportData follow the reply's order.
                Dim Rows As Xml.XmlNodeList = ReportRet.SelectNodes("./ReportData/*")
                For i As Integer = 0 To Rows.Count - 1
                    Dim TempReportRow As New ReportRow

                    Dim row As Xml.XmlNode = Rows.Item(i)
                    ' DataRow, SubtotalRow and TotalRow are read the same way and differ only in
                    ' the category they set; a TextRow has no cells and keeps its text in
                    ' rowValue.
                    If row.Name = "DataRow" Then
                        TempReportRow.rowCategory = qbRowCategory.dataString
                        Dim oAttrColl As Xml.XmlAttributeCollection = row.Attributes
                        If oAttrColl.GetNamedItem("rowNumber") IsNot Nothing Then
                            TempReportRow.rowNumber = Integer.Parse(oAttrColl.GetNamedItem("rowNumber").Value)
                        End If
                        ' Without RowData, the row gets rowType None and an empty rowValue, so the
                        ' RowDataType and RowDataValue fields still receive values.
                        Dim RowData As Xml.XmlNode = row.SelectSingleNode("./RowData")
                        If RowData IsNot Nothing Then
                            Dim atr As Xml.XmlAttributeCollection = RowData.Attributes
                            If atr.GetNamedItem("rowType") IsNot Nothing Then
                                TempReportRow.rowType = gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumCodeByXmlTag(atr.GetNamedItem("rowType").Value)
                            End If
                            If atr.GetNamedItem("value") IsNot Nothing Then
                                TempReportRow.rowValue = atr.GetNamedItem("value").Value
                            End If
                        Else
                            TempReportRow.rowType = qbRowType.None
                            TempReportRow.rowValue = ""
                        End If

                        Dim Cells As Xml.XmlNodeList
                        Cells = row.SelectNodes("./ColData")
                        If Cells IsNot Nothing Then
                            ' Cells keep only colID and value. Their type and title stay at None
                            ' and -1 because the insert methods take field names from
                            ' columnDescList by colID.
                            For j As Integer = 0 To Cells.Count - 1
                                Dim tempColumn As New ReportColumn
                                Dim cell As Xml.XmlNode = Cells.Item(j)

                                Dim cellAttr As Xml.XmlAttributeCollection = cell.Attributes
                                If cellAttr.GetNamedItem("colID") IsNot Nothing Then
                                    tempColumn.colID = Integer.Parse(cellAttr.GetNamedItem("colID").Value)
                                End If

                                If cellAttr.GetNamedItem("value") IsNot Nothing Then
                                    tempColumn.colValue = cellAttr.GetNamedItem("value").Value
                                End If
                                tempColumn.dataType = qbColumnsDataType.None
                                tempColumn.titleRow = -1
                                tempColumn.colType = qbReportColType.None
                                TempReportRow.coldata.Add(tempColumn)

                            Next
                        End If
                    End If

                    If row.Name = "TextRow" Then
                        TempReportRow.rowCategory = qbRowCategory.TextRow
                        Dim oAttrColl As Xml.XmlAttributeCollection = row.Attributes
                        If oAttrColl.GetNamedItem("rowNumber") IsNot Nothing Then
                            TempReportRow.rowNumber = Integer.Parse(oAttrColl.GetNamedItem("rowNumber").Value)
                        End If
                        If oAttrColl.GetNamedItem("value") IsNot Nothing Then
                            TempReportRow.rowValue = oAttrColl.GetNamedItem("value").Value
                        End If
                        TempReportRow.rowType = qbRowType.None
                        ' A text row gets an empty cell list, matching the insert branch that
                        ' writes no per-column fields for text rows.
                        TempReportRow.coldata = New List(Of ReportColumn)
                    End If
                    If row.Name = "SubtotalRow" Then
                        TempReportRow.rowCategory = qbRowCategory.dataSubtotal
                        Dim oAttrColl As Xml.XmlAttributeCollection = row.Attributes
                        If oAttrColl.GetNamedItem("rowNumber") IsNot Nothing Then
                            TempReportRow.rowNumber = Integer.Parse(oAttrColl.GetNamedItem("rowNumber").Value)
                        End If
                        Dim RowData As Xml.XmlNode = row.SelectSingleNode("./RowData")
                        If RowData IsNot Nothing Then
                            Dim atr As Xml.XmlAttributeCollection = RowData.Attributes
                            If atr.GetNamedItem("rowType") IsNot Nothing Then
                                TempReportRow.rowType = gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumCodeByXmlTag(atr.GetNamedItem("rowType").Value)
                            End If
                            If atr.GetNamedItem("value") IsNot Nothing Then
                                TempReportRow.rowValue = atr.GetNamedItem("value").Value
                            End If
                        Else
                            TempReportRow.rowType = qbRowType.None
                            TempReportRow.rowValue = ""
                        End If

                        Dim Cells As Xml.XmlNodeList
                        Cells = row.SelectNodes("./ColData")
                        If Cells IsNot Nothing Then
                            For j As Integer = 0 To Cells.Count - 1
                                Dim tempColumn As New ReportColumn
                                Dim cell As Xml.XmlNode = Cells.Item(j)

                                Dim cellAttr As Xml.XmlAttributeCollection = cell.Attributes
                                If cellAttr.GetNamedItem("colID") IsNot Nothing Then
                                    tempColumn.colID = Integer.Parse(cellAttr.GetNamedItem("colID").Value)
                                End If

                                If cellAttr.GetNamedItem("value") IsNot Nothing Then
                                    tempColumn.colValue = cellAttr.GetNamedItem("value").Value
                                End If
                                tempColumn.dataType = qbColumnsDataType.None
                                tempColumn.titleRow = -1
                                tempColumn.colType = qbReportColType.None
                                TempReportRow.coldata.Add(tempColumn)

                            Next
                        End If
                    End If
                    If row.Name = "TotalRow" Then
                        TempReportRow.rowCategory = qbRowCategory.dataTotal
                        Dim oAttrColl As Xml.XmlAttributeCollection = row.Attributes
                        If oAttrColl.GetNamedItem("rowNumber") IsNot Nothing Then
                            TempReportRow.rowNumber = Integer.Parse(oAttrColl.GetNamedItem("rowNumber").Value)
                        End If
                        Dim RowData As Xml.XmlNode = row.SelectSingleNode("./RowData")
                        If RowData IsNot Nothing Then
                            Dim atr As Xml.XmlAttributeCollection = RowData.Attributes
                            If atr.GetNamedItem("rowType") IsNot Nothing Then
                                TempReportRow.rowType = gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumCodeByXmlTag(atr.GetNamedItem("rowType").Value)
                            End If
                            If atr.GetNamedItem("value") IsNot Nothing Then
                                TempReportRow.rowValue = atr.GetNamedItem("value").Value
                            End If
                        Else
                            TempReportRow.rowType = qbRowType.None
                            TempReportRow.rowValue = ""
                        End If

                        Dim Cells As Xml.XmlNodeList
                        Cells = row.SelectNodes("./ColData")
                        If Cells IsNot Nothing Then
                            For j As Integer = 0 To Cells.Count - 1
                                Dim tempColumn As New ReportColumn
                                Dim cell As Xml.XmlNode = Cells.Item(j)

                                Dim cellAttr As Xml.XmlAttributeCollection = cell.Attributes
                                If cellAttr.GetNamedItem("colID") IsNot Nothing Then
                                    tempColumn.colID = Integer.Parse(cellAttr.GetNamedItem("colID").Value)
                                End If

                                If cellAttr.GetNamedItem("value") IsNot Nothing Then
                                    tempColumn.colValue = cellAttr.GetNamedItem("value").Value
                                End If
                                tempColumn.dataType = qbColumnsDataType.None
                                tempColumn.titleRow = -1
                                tempColumn.colType = qbReportColType.None
                                TempReportRow.coldata.Add(tempColumn)

                            Next
                        End If
                    End If
                    ' Rows whose rowNumber is -1 are left out. Any other child element, even one
                    ' whose name matched none of the cases above, is added with whatever the new
                    ' ReportRow holds.
                    If TempReportRow.rowNumber = -1 Then
                        Continue For
                    End If
                    reportData.rows.Add(TempReportRow)
                Next
            End If

            ' Appends descriptors for the three fields that the insert methods add to each row.
            ' Example: with NumColumns = 4 and four ColDesc elements, these get colIDs 5, 6 and 7
            ' at list indexes 4, 5 and 6, which keeps index = colID - 1.
            ReportColumn = New ReportColumn
            With ReportColumn
                .colID = NumColumns + 1
                .dataType = qbColumnsDataType.STRTYPE
                .colValue = "RowCategory"
                .titleRow = 1
                .colType = qbReportColType.None
            End With
            columnDescList.Add(ReportColumn)
            ReportColumn = New ReportColumn
            With ReportColumn
                .colID = NumColumns + 2
                .dataType = qbColumnsDataType.STRTYPE
                .colValue = "RowDataType"
                .titleRow = 1
                .colType = qbReportColType.None
            End With
            columnDescList.Add(ReportColumn)
            ReportColumn = New ReportColumn
            With ReportColumn
                .colID = NumColumns + 3
                .dataType = qbColumnsDataType.STRTYPE
                .colValue = "RowDataValue"
                .titleRow = 1
                .colType = qbReportColType.None
            End With
            columnDescList.Add(ReportColumn)
        Catch ex As Exception
            ' Any failure while walking is logged and recorded, and the caller goes on with the
            ' partly filled lists.
            glog.LogEntry(gError, ex.Message + ". Method: WalkReportRet. " + ReportDisplayName, gMyName, False)
            NewError(ReportDisplayName, "WalkReportRet", ex.Message)
        End Try
    End Sub
End Class
