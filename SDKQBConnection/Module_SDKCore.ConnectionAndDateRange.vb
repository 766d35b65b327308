' Opens and closes the module's shared database connection and converts report settings into
' values the database side can use. GetDatabaseDataTypeByQBDataType maps a column type to an SQL
' type name and size. TruncateTo rounds a date down. FromDataMacroToDateRange turns a named
' period, relative to the current clock, into from/to date strings. OpenDatabaseConnection reads
' gDatabaseSchema to pick one of five provider connection fields, and
' CloseDatabaseConnectionModule later closes whichever field the same DbType selects, so the
' schema must not change between the two calls. SetCustomFieldByTableNameQB copies XML custom
' field values into fifteen ByRef slots. Except in TruncateTo, errors are caught and logged
' through glog rather than raised.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations
Imports System.Xml
Imports System.Data

Partial Public Module Module_SDKCore
    'IMPORTANT!!! BEFORE ANY RELEASE ADD VERSION AND UPDATE INFO IMP-REL-01


    Public Sub GetDatabaseDataTypeByQBDataType(_qbDataType As Enumerations.qbColumnsDataType, ByRef dataType As String, ByRef _DataTypeLenght As String)
        ' Returns the type name and its size suffix separately; the suffix already carries its
        ' parentheses, so "varchar" and "(255)" join directly into "varchar(255)", and types with
        ' no size get an empty suffix.
        Try
            Select Case _qbDataType
                ' EnumString is the only case that yields an empty type name as well as an empty
                ' size, so a caller must handle a blank type for it.
                Case Enumerations.qbColumnsDataType.EnumString
                    dataType = ""
                    _DataTypeLenght = ""
                ' Amount, LONGTYPE, FLOATTYPE and PERCENTTYPE all map to decimal(15,5), which
                ' allows 15 digits in total with 5 of them after the decimal point.
                Case Enumerations.qbColumnsDataType.Amount
                    dataType = "decimal"
                    _DataTypeLenght = "(15,5)"
                Case Enumerations.qbColumnsDataType.Boolean
                    dataType = "bit"
                    _DataTypeLenght = ""
                Case Enumerations.qbColumnsDataType.DATETYPE
                    dataType = "datetime"
                    _DataTypeLenght = ""
                Case Enumerations.qbColumnsDataType.DateTimeType
                    dataType = "datetime"
                    _DataTypeLenght = ""
                Case Enumerations.qbColumnsDataType.Identifier
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                Case Enumerations.qbColumnsDataType.GuidType
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                Case Enumerations.qbColumnsDataType.IDTYPE
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                Case Enumerations.qbColumnsDataType.INTTYPE
                    dataType = "int"
                    _DataTypeLenght = ""
                Case Enumerations.qbColumnsDataType.LONGTYPE
                    dataType = "decimal"
                    _DataTypeLenght = "(15,5)"
                Case Enumerations.qbColumnsDataType.FLOATTYPE
                    dataType = "decimal"
                    _DataTypeLenght = "(15,5)"
                Case Enumerations.qbColumnsDataType.PERCENTTYPE
                    dataType = "decimal"
                    _DataTypeLenght = "(15,5)"
                Case Enumerations.qbColumnsDataType.STRTYPE
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                ' STR1023TYPE gets the same 255-character size as the other string types.
                Case Enumerations.qbColumnsDataType.STR1023TYPE
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                Case Enumerations.qbColumnsDataType.STR255TYPE
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                ' Any type not listed, including values added to the enumeration later, falls back
                ' to varchar(255).
                Case Else
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
            End Select
        Catch ex As Exception
            ' Besides writing to the log, the error is passed to NewError, so it is reported
            ' through both channels.
            glog.LogEntry(gError, ex.Message & ". Method: GetDatabaseDataTypeByQBDataType", gMyName, False)
            NewError("ModuleDLL", "GetDatabaseDataTypeByQBDataType", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps every component down to the chosen unit and zeroes the rest. For a time of
    ''' 14:37:52.250, TruncateTo_Hour gives 14:00:00 and TruncateTo_Minute gives 14:37:00.
    ''' </summary>
    Public Function TruncateTo(ByVal dt As DateTime, _truncateTo As Enumerations.DateTruncate) As DateTime

        If (_truncateTo = Enumerations.DateTruncate.TruncateTo_Year) Then
            TruncateTo = New DateTime(dt.Year, 1, 1)
        ElseIf (_truncateTo = Enumerations.DateTruncate.TruncateTo_Month) Then
            TruncateTo = New DateTime(dt.Year, dt.Month, 1)
        ElseIf (_truncateTo = Enumerations.DateTruncate.TruncateTo_Day) Then
            TruncateTo = New DateTime(dt.Year, dt.Month, dt.Day)
        ElseIf (_truncateTo = Enumerations.DateTruncate.TruncateTo_Hour) Then
            TruncateTo = New DateTime(dt.Year, dt.Month, dt.Day, dt.Hour, 0, 0)
        ElseIf (_truncateTo = Enumerations.DateTruncate.TruncateTo_Minute) Then
            TruncateTo = New DateTime(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, 0)
        Else
            TruncateTo = New DateTime(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
        End If

        ' Returns the value already assigned to the function name; the DateTime constructors used
        ' above always produce a Kind of Unspecified, whatever the input's Kind.
        Return TruncateTo
    End Function

    ''' <summary>
    ''' Returns False when no schema is loaded or when opening throws; in that case the exception
    ''' text is also left in gStatusMessage for the caller to show.
    ''' </summary>
    Public Function OpenDatabaseConnection() As Boolean
        Try
            If IsNothing(gDatabaseSchema) Then
                OpenDatabaseConnection = False
                Exit Function
            End If

            ' Each call builds a new connection object and stores it in the module field for its
            ' provider, replacing the earlier reference. A DbType outside these five cases opens
            ' nothing but still returns True.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    oConnAccess = New OleDbConnection(gDatabaseSchema.ConnectionString)
                    If oConnAccess.State = ConnectionState.Closed Then oConnAccess.Open()
                    ' gConnectionString is set only after Open succeeds, so a failed open leaves
                    ' the previous value in place.
                    gConnectionString = gDatabaseSchema.ConnectionString
                Case Enumerations.DatabaseType.SQLServer
                    ' For SQL Server and MySQL, the database name is appended as a "database="
                    ' key. Azure, Oracle and Access use the schema's connection string unchanged,
                    ' so it must already name the database.
                    oConnSQL = New SqlConnection(gDatabaseSchema.ConnectionString & ";" & "database=" & gDatabaseSchema.DbName)
                    If oConnSQL.State = ConnectionState.Closed Then oConnSQL.Open()
                    gConnectionString = gDatabaseSchema.ConnectionString & ";" & "database=" & gDatabaseSchema.DbName
                Case Enumerations.DatabaseType.Azure
                    oConnSQL = New SqlConnection(gDatabaseSchema.ConnectionString)
                    If oConnSQL.State = ConnectionState.Closed Then oConnSQL.Open()
                    gConnectionString = gDatabaseSchema.ConnectionString

                Case Enumerations.DatabaseType.MySQL
                    oConnMySQL = New MySqlConnection(gDatabaseSchema.ConnectionString & ";" & "database=" & gDatabaseSchema.DbName)
                    If oConnMySQL.State = ConnectionState.Closed Then oConnMySQL.Open()
                    gConnectionString = gDatabaseSchema.ConnectionString & ";" & "database=" & gDatabaseSchema.DbName
                Case Enumerations.DatabaseType.Oracle
                    oConnOracle = New OracleConnection(gDatabaseSchema.ConnectionString)
                    If oConnOracle.State = ConnectionState.Closed Then oConnOracle.Open()
                    gConnectionString = gDatabaseSchema.ConnectionString
            End Select


            ' Reached only when no exception was raised in the Select above.
            OpenDatabaseConnection = True

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: OpenDatabaseConnection", gMyName, False)
            gStatusMessage = ex.Message
            OpenDatabaseConnection = False
        End Try
    End Function

    ''' <summary>
    ''' Must be called after OpenDatabaseConnection with the same gDatabaseSchema, because DbType
    ''' alone picks the field to close. If the schema or that field is Nothing, the resulting
    ''' exception is caught and only logged.
    ''' </summary>
    Public Sub CloseDatabaseConnectionModule()
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    oConnAccess.Close()
                Case Enumerations.DatabaseType.SQLServer
                    oConnSQL.Close()
                Case Enumerations.DatabaseType.Azure
                    oConnSQL.Close()
                Case Enumerations.DatabaseType.MySQL
                    oConnMySQL.Close()
                Case Enumerations.DatabaseType.Oracle
                    oConnOracle.Close()
            End Select

        Catch ex As Exception
            ' The log text names the method CloseDatabaseConnection, which differs from this Sub's
            ' name, so search logs by that text.
            glog.LogEntry(gError, ex.Message & ". Method: CloseDatabaseConnection", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fills both ByRef strings with culture-formatted dates built from Date.Now. Many results keep
    ''' the current time of day, because DateAdd on Date.Now does not reset it. Results are passed
    ''' between steps as strings and read back with Date.Parse, so the round trip depends on the
    ''' current culture's date format.
    ''' </summary>
    Public Sub FromDataMacroToDateRange(_ReportDateMacro As qbReportDateMacro, ByRef _FromReportDate As String, ByRef _ToReportDate As String)
        Try
            Dim curmonth As Integer = 0
            Dim curday As Integer = 0
            Dim curyear As Integer = 0
            Dim prevmonth As Integer = 0
            ' Month, day and year are each read from a separate Date.Now call, so a run at
            ' midnight could mix values from two different days.
            curmonth = Month(Date.Now)
            curday = Day(Date.Now)
            curyear = Year(Date.Now)

            Select Case _ReportDateMacro
                ' All clears both bounds to empty strings, meaning no date limit.
                Case Enumerations.qbReportDateMacro.All
                    _FromReportDate = ""
                    _ToReportDate = ""
                ' None leaves the caller's strings untouched, as does any macro value not listed
                ' below.
                Case Enumerations.qbReportDateMacro.None
                    Exit Sub
                Case Enumerations.qbReportDateMacro.LastMonth
                    ' Subtracting (day - 1) days gives the first of the current month, and one
                    ' month back from that gives the first of the previous month. For the 18th, 1
                    ' - 18 = -17 days lands on the 1st.
                    _FromReportDate = DateAdd(DateInterval.Day, 1 - curday, Date.Now).ToString
                    _FromReportDate = DateAdd(DateInterval.Month, -1, Date.Parse(_FromReportDate)).ToString
                    ' Subtracting the full day count lands on the last day of the previous month;
                    ' for the 18th, 18 days back is the day before the 1st.
                    _ToReportDate = DateAdd(DateInterval.Day, 0 - curday, Date.Now).ToString
                Case Enumerations.qbReportDateMacro.LastMonthToDate
                    _FromReportDate = DateAdd(DateInterval.Day, 1 - curday, Date.Now).ToString
                    _FromReportDate = DateAdd(DateInterval.Month, -1, Date.Parse(_FromReportDate)).ToString
                    _ToReportDate = Date.Now.ToString
                Case Enumerations.qbReportDateMacro.LastQuarter
                    ' Int((curmonth - 1) / 3) is the zero-based index of the current quarter.
                    ' Months 1-3 give 0, and the code maps that to October of the previous year.
                    ' Months 4-6 give 1, which is kept as January. Months 7-9 give 2, mapped to (2
                    ' - 1) * 3 + 1 = 4. Months 10-12 give 3, mapped to 7.
                    prevmonth = Int((curmonth - 1) / 3)
                    If (prevmonth = 0) Then
                        prevmonth = 10
                        curyear = curyear - 1
                    ElseIf (prevmonth <> 1) Then
                        prevmonth = (prevmonth - 1) * 3 + 1
                    End If
                    _FromReportDate = DateSerial(curyear, prevmonth, 1).ToString
                    ' Three months after the quarter's first day, minus one day, is its last day;
                    ' from 1 April this yields 30 June.
                    _ToReportDate = DateAdd(DateInterval.Month, 3, Date.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, -1, Date.Parse(_ToReportDate)).ToString
                Case Enumerations.qbReportDateMacro.LastQuarterToDate
                    prevmonth = Int((curmonth - 1) / 3)
                    If (prevmonth = 0) Then
                        prevmonth = 10
                        curyear = curyear - 1
                    ElseIf (prevmonth <> 1) Then
                        prevmonth = (prevmonth - 1) * 3 + 1
                    End If
                    _FromReportDate = DateSerial(curyear, prevmonth, 1).ToString
                    _ToReportDate = Date.Now.ToString
                Case Enumerations.qbReportDateMacro.LastWeek
                    _FromReportDate = DateAdd(DateInterval.WeekOfYear, -1, Date.Now).ToString
                    ' Weekday uses its default first day, so Sunday is 1 and Saturday is 7. Moving
                    ' back (Weekday - 1) days lands on the Sunday of the week that was one week
                    ' ago, and Saturday is six days later.
                    prevmonth = Weekday(Date.Parse(_FromReportDate))
                    _FromReportDate = DateAdd(DateInterval.Day, 1 - prevmonth, Date.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, 6, Date.Parse(_FromReportDate)).ToString
                Case Enumerations.qbReportDateMacro.LastWeekToDate
                    _FromReportDate = DateAdd(DateInterval.WeekOfYear, -1, Date.Now).ToString
                    prevmonth = Weekday(Date.Parse(_FromReportDate))
                    _FromReportDate = DateAdd(DateInterval.Day, 1 - prevmonth, Date.Parse(_FromReportDate)).ToString
                    _ToReportDate = Date.Now.ToString
                Case Enumerations.qbReportDateMacro.LastYear
                    _FromReportDate = DateSerial(curyear - 1, 1, 1).ToString
                    _ToReportDate = DateSerial(curyear - 1, 12, 31).ToString
                Case Enumerations.qbReportDateMacro.LastYearToDate
                    _FromReportDate = DateSerial(curyear - 1, 1, 1).ToString
                    _ToReportDate = Date.Now.ToString
                ' The range starts tomorrow and ends four weeks after tomorrow.
                Case Enumerations.qbReportDateMacro.NextFourWeeks
                    _FromReportDate = DateAdd(DateInterval.Day, 1, Date.Now).ToString
                    _ToReportDate = DateAdd(DateInterval.WeekOfYear, 4, Date.Parse(_FromReportDate)).ToString
                Case Enumerations.qbReportDateMacro.NextMonth
                    _FromReportDate = DateAdd(DateInterval.Month, 1, Date.Now).ToString
                    ' One month ahead is rebuilt with DateSerial as the 1st of that month, which
                    ' drops the time of day. The end is one month later minus one day.
                    _FromReportDate = DateSerial(Year(Date.Parse(_FromReportDate)), Month(Date.Parse(_FromReportDate)), 1).ToString
                    _ToReportDate = DateAdd(DateInterval.Month, 1, Date.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, -1, Date.Parse(_ToReportDate)).ToString
                Case Enumerations.qbReportDateMacro.NextQuarter
                    ' The first month of the next quarter; in October to December it wraps to
                    ' January of the following year.
                    If (curmonth < 4) Then
                        prevmonth = 4
                    ElseIf (curmonth < 7) Then
                        prevmonth = 7
                    ElseIf (curmonth < 10) Then
                        prevmonth = 10
                    Else
                        prevmonth = 1
                        curyear = curyear + 1
                    End If
                    ' The Date from DateSerial is converted implicitly to a string here, without
                    ' an explicit ToString call.
                    _FromReportDate = DateSerial(curyear, prevmonth, 1)
                    _ToReportDate = DateAdd(DateInterval.Month, 3, Date.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, -1, Date.Parse(_ToReportDate)).ToString
                Case Enumerations.qbReportDateMacro.NextWeek
                    _FromReportDate = DateAdd(DateInterval.WeekOfYear, 1, Date.Now).ToString
                    _FromReportDate = DateAdd(DateInterval.Day, 1 - Weekday(Date.Parse(_FromReportDate)), Date.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, 6, Date.Parse(_FromReportDate)).ToString
                Case Enumerations.qbReportDateMacro.NextYear
                    _FromReportDate = DateSerial(curyear + 1, 1, 1).ToString
                    ' The Date is assigned to the string implicitly here, as in NextQuarter above.
                    _ToReportDate = DateSerial(curyear + 1, 12, 31)
                Case Enumerations.qbReportDateMacro.ThisMonth
                    _FromReportDate = DateSerial(curyear, curmonth, 1).ToString
                    _ToReportDate = DateAdd(DateInterval.Month, 1, Date.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, -1, Date.Parse(_ToReportDate)).ToString
                Case Enumerations.qbReportDateMacro.ThisMonthToDate
                    _FromReportDate = DateSerial(curyear, curmonth, 1).ToString
                    _ToReportDate = Date.Now.ToString
                Case Enumerations.qbReportDateMacro.ThisQuarter
                    ' Rounds the month down to its quarter's first month; for August, Int(7 / 3) *
                    ' 3 + 1 = 7, which is July.
                    prevmonth = Int((curmonth - 1) / 3) * 3 + 1
                    _FromReportDate = DateSerial(curyear, prevmonth, 1).ToString
                    _ToReportDate = DateAdd(DateInterval.Month, 3, Date.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, -1, Date.Parse(_ToReportDate)).ToString
                Case Enumerations.qbReportDateMacro.ThisQuarterToDate
                    prevmonth = Int((curmonth - 1) / 3) * 3 + 1
                    _FromReportDate = DateSerial(curyear, prevmonth, 1).ToString
                    _ToReportDate = Date.Now.ToString
                Case Enumerations.qbReportDateMacro.ThisWeek
                    ' For a Wednesday, Weekday is 4, so the week starts 3 days back on Sunday and
                    ' ends six days later on Saturday.
                    _FromReportDate = DateAdd(DateInterval.Day, 1 - Weekday(Date.Now), Date.Now).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, 6, Date.Parse(_FromReportDate)).ToString
                Case Enumerations.qbReportDateMacro.ThisWeekToDate
                    _FromReportDate = DateAdd(DateInterval.Day, 1 - Weekday(Date.Now), Date.Now).ToString
                    _ToReportDate = Date.Now.ToString
                Case Enumerations.qbReportDateMacro.ThisYear
                    _FromReportDate = DateSerial(curyear, 1, 1).ToString
                    _ToReportDate = DateSerial(curyear, 12, 31).ToString
                Case Enumerations.qbReportDateMacro.ThisYearToDate
                    _FromReportDate = DateSerial(curyear, 1, 1).ToString
                    _ToReportDate = Date.Now.ToString
                Case Enumerations.qbReportDateMacro.Today
                    _FromReportDate = Date.Now.ToString
                    ' Both bounds come from separate Date.Now reads and include the time of day,
                    ' so the from value can be slightly earlier than the to value.
                    _ToReportDate = Date.Now
                Case Enumerations.qbReportDateMacro.Yesterday
                    _FromReportDate = DateAdd(DateInterval.Day, -1, Date.Now).ToString
                    ' Yesterday's single value is used as both bounds.
                    _ToReportDate = _FromReportDate
            End Select

        Catch ex As Exception
            ' A parse failure part way through a case leaves the outputs only partly updated; the
            ' error is only logged.
            glog.LogEntry(gError, ex.Message & ". Method: FromDataMacroToDateRange", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Processes each DataExtRet node in turn. The position that gDataExtDef returns for the node's
    ''' name and table picks which of the fifteen ByRef slots gets the value. When
    ''' gPrintCustomFieldName is set, the value is prefixed with "Name:". For example, name Color,
    ''' value Red and position 3 give CustomField3 = "Color:Red".
    ''' </summary>
    Public Sub SetCustomFieldByTableNameQB(_TableNameQB As String, DataExtRetList As XmlNodeList, ByRef CustomField1 As String, ByRef CustomField2 As String, ByRef CustomField3 As String, ByRef CustomField4 As String, ByRef CustomField5 As String, ByRef CustomField6 As String, ByRef CustomField7 As String, ByRef CustomField8 As String, ByRef CustomField9 As String, ByRef CustomField10 As String, ByRef CustomField11 As String, ByRef CustomField12 As String, ByRef CustomField13 As String, ByRef CustomField14 As String, ByRef CustomField15 As String)
        Try
            Dim _DataValue As String = ""
            Dim _pos As Long = -1
            Dim i As Integer = 0
            ' Slots that no node maps to keep the caller's values. If two nodes map to the same
            ' position, the later node overwrites the earlier one.
            For i = 0 To DataExtRetList.Count - 1 Step 1
                Dim DataExtRet As XmlNode = DataExtRetList.Item(i)
                If gPrintCustomFieldName Then
                    ' A node without a DataExtName or DataExtValue child causes an exception that
                    ' ends the whole loop. Slots filled before that point keep their new values.
                    _DataValue = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":"
                Else
                    _DataValue = ""
                End If

                _pos = gDataExtDef.GetCustomFieldPosition(DataExtRet.SelectSingleNode("./DataExtName").InnerText, _TableNameQB)
                ' Positions outside 1 to 15, including -1, match no case, and the node is skipped.
                Select Case _pos
                    Case 1
                        CustomField1 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 2
                        CustomField2 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 3
                        CustomField3 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 4
                        CustomField4 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 5
                        CustomField5 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 6
                        CustomField6 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 7
                        CustomField7 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 8
                        CustomField8 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 9
                        CustomField9 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 10
                        CustomField10 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 11
                        CustomField11 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 12
                        CustomField12 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 13
                        CustomField13 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 14
                        CustomField14 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                    Case 15
                        CustomField15 = _DataValue & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                End Select
            Next
        Catch ex As Exception
            ' Errors are only logged here and are not passed to NewError.
            glog.LogEntry(gError, ex.Message & ". Method: SetCustomFieldByTableNameQB", gMyName, False)
        End Try
    End Sub

End Module
