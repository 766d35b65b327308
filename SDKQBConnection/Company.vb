Imports System.Xml
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Reads the single company record from QuickBooks and writes it as one row to the company table.
''' The constants below mark it as read-only toward QuickBooks.
''' </summary>
Public Class Company

    ''' <summary>
    ''' Set to False, as are UpdateAllows and DeleteAllows. The only QuickBooks call made in this
    ''' class is SendRequestToQB for the Company table, and its reply is only read, parsed into the
    ''' public fields and copied to the local database.
    ''' </summary>
    Public Const InsertAllows As Boolean = False ' Does this object allows to insert to QB
    Public Const UpdateAllows As Boolean = False ' Does this object allows to update in QB
    Public Const DeleteAllows As Boolean = False ' Does this object allows to delete in QB
    ''' <summary>
    ''' Populate handles the whole table in one pass rather than merging with what is already
    ''' stored: it calls CreateTable, and each writer then calls DeleteRecordFromDB before its
    ''' single insert.
    ''' </summary>
    Public Const FullPopulate As Boolean = True ' Does this table goes throw full Populate phsae
    ''' <summary>
    ''' Passed to SendRequestToQB, GetAttributes and TracePopulateSave, and used as the source
    ''' argument of every NewError call in this class. Errors from the query, the parse and each
    ''' database writer are therefore all filed under this one name.
    ''' </summary>
    Public Const TableNameQB As String = "Company" ' QuickBooks Table Name
    ''' <summary>
    ''' Lowercase name given to DeleteRecordFromDB, CreateTable and the AppendStartQuery and
    ''' AppendEndQuery pair. The INSERT text in each writer spells "company" itself, so changing
    ''' this constant alone would leave every insert aimed at the old table name.
    ''' </summary>
    Public Const TableNameDB As String = "company" ' db Table Name
    ''' <summary>
    ''' Set only by GetCompanyFieldsFromQB, and only when the status is "0"; Populate never touches
    ''' them.
    ''' </summary>
    Public StatusCode As String = ""
    ''' <summary>
    ''' Copied from gStatusSeverity together with StatusCode and StatusMessage. All three describe
    ''' the QuickBooks reply and say nothing about whether the parse that follows succeeded.
    ''' </summary>
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""
    ''' <summary>
    ''' The same enumeration value that both query methods pass to SendRequestToQB as the second
    ''' argument. They write Enumerations.qbTableName.Company out in full, so changing this constant
    ''' does not change the request they send.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Company

    ''' <summary>
    ''' Every field holds response text, and "" means not received, which makes the writers leave
    ''' that column out. Fields are not cleared between walks, so a reused instance keeps earlier
    ''' values unless the new response overwrites them.
    ''' </summary>
    Public IsSampleCompany As String = ""
    Public CompanyName As String = ""
    Public LegalCompanyName As String = ""
    ''' <summary>
    ''' The ten Address_ fields mirror the Address element's children: Addr1 to Addr5, City, State,
    ''' PostalCode, Country and Note. Every writer inserts each one under a column of the same name
    ''' and binds it under a parameter of that name.
    ''' </summary>
    Public Address_Addr1 As String = ""
    Public Address_Addr2 As String = ""
    Public Address_Addr3 As String = ""
    Public Address_Addr4 As String = ""
    Public Address_Addr5 As String = ""
    Public Address_City As String = ""
    Public Address_State As String = ""
    Public Address_PostalCode As String = ""
    Public Address_Country As String = ""
    Public Address_Note As String = ""
    ''' <summary>
    ''' Filled from the LegalAddress element's children in the same ten-part layout as the Address_
    ''' fields, and inserted under columns with exactly these names.
    ''' </summary>
    Public LegalAddress_Addr1 As String = ""
    Public LegalAddress_Addr2 As String = ""
    Public LegalAddress_Addr3 As String = ""
    Public LegalAddress_Addr4 As String = ""
    Public LegalAddress_Addr5 As String = ""
    Public LegalAddress_City As String = ""
    Public LegalAddress_State As String = ""
    Public LegalAddress_PostalCode As String = ""
    Public LegalAddress_Country As String = ""
    Public LegalAddress_Note As String = ""
    Public AddressCust_Addr1 As String = ""
    Public AddressCust_Addr2 As String = ""
    Public AddressCust_Addr3 As String = ""
    Public AddressCust_Addr4 As String = ""
    Public AddressCust_Addr5 As String = ""
    Public AddressCust_City As String = ""
    Public AddressCust_State As String = ""
    Public AddressCust_PostalCode As String = ""
    Public AddressCust_Country As String = ""
    Public AddressCust_Note As String = ""
    Public AddressBlockCust_Addr1 As String = ""
    Public AddressBlockCust_Addr2 As String = ""
    Public AddressBlockCust_Addr3 As String = ""
    Public AddressBlockCust_Addr4 As String = ""
    Public AddressBlockCust_Addr5 As String = ""
    ''' <summary>
    ''' Phone, Fax, Email and CompanyWebSite are kept exactly as received. No format check and no
    ''' FilterField pass is applied to them before any writer binds them.
    ''' </summary>
    Public Phone As String = ""
    Public Fax As String = ""
    Public Email As String = ""
    Public CompanyWebSite As String = ""
    ''' <summary>
    ''' The two month fields stay text here and in every writer. None of the writers converts them
    ''' to a number, so each is bound as a string parameter.
    ''' </summary>
    Public FirstMonthFiscalYear As String = ""
    Public FirstMonthIncomeTaxYear As String = ""
    Public CompanyType As String = ""
    Public EIN As String = ""
    Public SSN As String = ""
    Public TaxForm As String = ""
    ''' <summary>
    ''' Holds one flattened text for all Service children rather than a separate row per service.
    ''' WalkCompanyRet empties it and rebuilds it on each walk that reaches the services step.
    ''' </summary>
    Public SubscribedServices As String = ""
    Public AccountantCopy As String = ""

    ''' <summary>
    ''' Raised only by GetCompanyFieldsFromQB. Populate and the writers log failures instead and
    ''' raise only StatusEvent, RecordEvent and CancelEvent.
    ''' </summary>
    Public Event ErrorEvent(ByVal _Message As String)
    ''' <summary>
    ''' Carries short progress text. Both query methods send "Querying QuickBooks", "QuickBooks
    ''' Queried" and "Sending records to database", and Populate sends "Populating Company Table."
    ''' before those.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' _CountTotal comes from gtotalRecord, which this class never sets, so it carries whatever
    ''' value the global already holds.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Has no argument, so a listener cannot tell a gCancel stop from the failed database
    ''' connection in Populate. Both arrive as the same event, and the method that raised it then
    ''' stops.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Fills the public fields from QuickBooks without writing to any database. Failures are
    ''' reported through ErrorEvent; callers read the fields afterwards.
    ''' </summary>
    Public Sub GetCompanyFieldsFromQB()
        ' Steps run in a fixed order: send the query, check for cancel, check for a reply, read
        ' the status, then trace and parse. Each exit before parsing leaves the public fields
        ' exactly as they were before the call.
        Try
            ' Sent before the first cancel check, so listeners see "Querying QuickBooks" even when
            ' the method then stops at once with CancelEvent.
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is polled only between steps. A cancel raised during SendRequestToQB takes
            ' effect after it returns.
            If gCancel Then
                RaiseEvent CancelEvent()
                ' Leaves without raising ErrorEvent, so a cancel reaches listeners only through
                ' CancelEvent, and no request has been sent at this point.
                Exit Sub
            End If
            ' Its result does not come back as a return value. The checks below read gResponse,
            ' gError and gStatusMessage, so this call must leave those globals describing this
            ' request and not an earlier one.
            SendRequestToQB(Company.TableNameQB, Enumerations.qbTableName.Company)
            ' Raised whether or not a reply came back, because the empty-reply test comes only
            ' after this line.
            RaiseEvent StatusEvent("QuickBooks Queried")
            'Set the New status message
            If gCancel Then
                ' This check sits between the request and any parsing. A cancel seen here discards
                ' the reply unread and leaves the fields untouched.
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'Check response from QB
            If gResponse = "" Then
                'When there is No response
                RaiseEvent ErrorEvent("Company: Error" & gError & ". StatusMessage:" & gStatusMessage)
                ' StatusCode, StatusSeverity and StatusMessage are not updated on this path, so
                ' they still describe whichever earlier call last reached the success branch.
                Exit Sub
            End If
            ' Called only once a non-empty response exists; the gStatusCode test follows it.
            GetAttributes(Company.TableNameQB)


            'If the response is 0 then the pull was successfull
            If gStatusCode = "0" Then
                ' Copied only on this success path, before parsing. If parsing then fails, these
                ' still report the query status, and on the error branch they keep their previous
                ' values.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'Save the XML response only if the Trace option is turn on
                TracePopulateSave(Company.TableNameQB, "")
                'Start parsing the response
                WalkCompanyQueryRs()
                ' The text names a database step, but this method never opens a connection or
                ' writes a row. After the next cancel check it simply ends, with the fields filled
                ' from the reply.
                RaiseEvent StatusEvent("Sending records to database")
                ' By this point the fields are already filled from the response, so a cancel here
                ' leaves them populated.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
            Else
                'Get the result from QB and decide if there is an error
                RaiseEvent ErrorEvent("Company: Error" & gError & ". StatusMessage:" & gStatusMessage)
                ' Exits before TracePopulateSave and WalkCompanyQueryRs, so a non-zero status
                ' leaves every field as it was. The event text matches the empty-reply case, so
                ' only gStatusMessage tells the two apart.
                Exit Sub
            End If

        Catch ex As Exception
            ' Every exception ends here as NewError plus ErrorEvent; nothing propagates to the
            ' caller.
            NewError(Company.TableNameQB, "Error Populating Company Table. ", ex.Message, "", Nothing)
            ' NewError and the event carry the same exception message. The event text is
            ' "CompanyError Populating Company Table. " followed by that message, with no space
            ' after "Company".
            RaiseEvent ErrorEvent("CompanyError Populating Company Table. " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True once the database writer has been called. The writers catch and log their own
    ''' failures, so True does not prove the row was inserted.
    ''' </summary>
    Public Function Populate() As Boolean
        ' Runs the same query, cancel, reply and status steps as GetCompanyFieldsFromQB, then
        ' opens the database, writes the start marker, runs CreateTable, writes the row and writes
        ' the end marker. It never copies the status into StatusCode, StatusSeverity or
        ' StatusMessage.
        Try
            ' Logged at gInfo before any other step, so the log shows the attempt even when a
            ' cancel follows at once.
            glog.LogEntry(gInfo, "Populating Company Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Company Table.")
            ' Reset here so RecordEvent counts from 1 for this table; each writer adds one for its
            ' single row.
            gRecordSent = 0
            'Send Request to QB
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' The first cancel check comes before any QuickBooks call. A cancel that is already
            ' set stops the method with no request sent, and it returns False.
            If gCancel Then
                ' The caller gets the same False as for a failure, so this event is the only sign
                ' that the stop was a cancel.
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Both public methods send this same request and read the same globals. Calling one
            ' after the other replaces gResponse and the status values that the first left behind.
            SendRequestToQB(Company.TableNameQB, Enumerations.qbTableName.Company)
            RaiseEvent StatusEvent("QuickBooks Queried")
            'Set the New status message
            If gCancel Then
                RaiseEvent CancelEvent()
                ' A cancel here drops the reply before GetAttributes reads it, so neither the
                ' fields nor the database change.
                Return False
            End If
            'Check response from QB
            If gResponse = "" Then
                'When there is No response
                glog.LogEntry(gError, "Company: " & gStatusMessage, gMyName, False)
                ' Only gStatusMessage is logged on an empty response; no ErrorEvent is raised in
                ' this method.
                Return False
            End If
            ' Must run before the status test below. Here the status it yields is used only for
            ' that test and the error log, and is never stored on the instance.
            GetAttributes(Company.TableNameQB)
            'If the response is 0 then the pull was successfull
            If gStatusCode = "0" Then

                'Save the XML response only if the Trace option is turn on
                TracePopulateSave(Company.TableNameQB, "")
                'Start parsing the response
                WalkCompanyQueryRs()
                RaiseEvent StatusEvent("Sending records to database")
                ' A cancel here comes after parsing but before any database work. The fields are
                ' filled, the table is left as it was, and the method returns False.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The connection is opened only after the reply has been parsed and the last
                ' cancel check has passed. No connection is opened for an empty reply, an error
                ' status or a cancel.
                If Not OpenDatabaseConnection() Then
                    glog.LogEntry(gError, "Error Populating Company Table. NO database connection.", gMyName, False)
                    ' A failed connection reaches listeners as CancelEvent, not as an error; only
                    ' the log records it as an error.
                    RaiseEvent CancelEvent()
                    ' Returns before AppendStartQuery, so no start marker is written without its
                    ' matching end marker.
                    Return False
                End If
                ' Paired with AppendEndQuery below.
                AppendStartQuery(Company.TableNameDB)
                ' Runs after the connection check and receives the connection string, not the
                ' open connection, so the table is rebuilt only when the open succeeded.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, Company.TableNameDB, gConnectionString)
                ' The writer is chosen from gDatabaseSchema.DbType, the same value CreateTable has
                ' just received, so the table is built and filled for one database type.
                SendResponseToDatabase()


                ' Reached after every writer call, since SendResponseToDatabase and the writers do
                ' not throw.
                AppendEndQuery(Company.TableNameDB)

                ' Also reached when DbType matches none of the writer cases and nothing was
                ' written. True means only that the write step ran to its end.
                Return True
            Else
                ' Any status other than "0", including positive codes, ends here without parsing.
                glog.LogEntry(gError, "Error Populating Company Table. " & gStatusMessage, gMyName, False)
                ' GetCompanyFieldsFromQB raises ErrorEvent on this same condition; this path
                ' reports it only through the log and the False return.
                Return False
            End If

        Catch ex As Exception
            ' Logged and recorded, then reported to the caller only through the False return; no
            ' ErrorEvent is raised.
            glog.LogEntry(gError, "Error Populating Company Table. " & ex.Message, gMyName, False)
            NewError(Company.TableNameQB, "Error Populating Company Table. ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

#Region "Send the Reponse to Database"
    ''' <summary>
    ''' Chooses one writer from gDatabaseSchema.DbType. A type not listed in the Select Case matches
    ''' nothing, so the method returns without writing or logging anything.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            'Send to Database
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SqlServer
                    SQLServerPopulate()
                ' Azure uses the same writer as SQL Server.
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            ' Logged and added to the error list; Populate itself is not told of the failure.
            glog.LogEntry(gError, "Error Sending Company Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the single company row through OleDb on oConnAccess. It calls DeleteRecordFromDB,
    ''' reports progress, builds one INSERT that lists only the non-empty fields with a parameter
    ''' for each, runs it and counts the added row.
    ''' </summary>
    Private Sub AccessPopulate()
        ' The three builders are declared before the Try so the Catch can put the statement text
        ' built so far into its log entry. sql stays "" when the failure comes before the INSERT
        ' text is started.
        Dim sql As String = ""
        Dim sqlColumn As String = ""
        Dim sqlValue As String = ""
        Try
            ' Runs before any parameter is built, so whatever it removes is already gone if a
            ' conversion or the insert below then fails.
            DeleteRecordFromDB(Company.TableNameDB, True)
            ' The count and RecordEvent go out before the insert is attempted, so progress reports
            ' the row as sent even when the insert then fails.
            gRecordSent += 1
            sql = ""
            ' Raised after the increment. Populate resets gRecordSent to 0, so for this single row
            ' the event reports 1 as the count sent.
            RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
            sqlColumn = "" : sqlValue = ""
            sql = "INSERT INTO company ( "


            ' OleDb binds parameters by position, not by name, for text commands. The AddWithValue
            ' calls below must stay in the same order as the placeholders appended to sqlValue.
            ' Each block adds both together, which keeps them aligned.
            commandAccess = New OleDb.OleDbCommand
            ' Every member call inside this With targets the new command. Each block below adds
            ' one parameter, one column name and one placeholder together, so the parameter count
            ' always equals the number of listed columns.
            With commandAccess
                .Parameters.Clear()

                ' IsSampleCompany is the only column appended without a leading comma, and every
                ' later block prepends one, so this block runs first. The comma left in front when
                ' it is empty is trimmed when the statement is built.
                If IsSampleCompany <> "" Then
                    ' Convert.ToBoolean accepts "true" or "false" in any case, with surrounding
                    ' white space. Any other text throws FormatException, which is caught below,
                    ' and then no row is inserted.
                    .Parameters.AddWithValue("@IsSampleCompany", Convert.ToBoolean(IsSampleCompany))
                    sqlColumn = sqlColumn & "IsSampleCompany"
                    sqlValue = sqlValue & "@IsSampleCompany"
                End If
                ' Each block skips an empty field, which leaves its column out of the insert so it
                ' takes the table default. An element present with empty text cannot be told apart
                ' from a missing one.
                If CompanyName <> "" Then
                    ' The bound value is the FilterField result, because WalkCompanyRet filters
                    ' CompanyName after reading it and before any writer runs.
                    .Parameters.AddWithValue("@CompanyName", CompanyName)
                    sqlColumn = sqlColumn & ",CompanyName"
                    sqlValue = sqlValue & ",@CompanyName"
                End If
                If LegalCompanyName <> "" Then
                    ' Worked example of the positional rule: with CompanyName and LegalCompanyName
                    ' set and IsSampleCompany empty, the parameters go in as CompanyName then
                    ' LegalCompanyName, and the VALUES list reads
                    ' "@CompanyName,@LegalCompanyName", so each value meets the placeholder in the
                    ' same position.
                    .Parameters.AddWithValue("@LegalCompanyName", LegalCompanyName)
                    sqlColumn = sqlColumn & ",LegalCompanyName"
                    sqlValue = sqlValue & ",@LegalCompanyName"
                End If
                If Address_Addr1 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr1", Address_Addr1)
                    sqlColumn = sqlColumn & ",Address_Addr1"
                    sqlValue = sqlValue & ",@Address_Addr1"
                End If
                If Address_Addr2 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr2", Address_Addr2)
                    sqlColumn = sqlColumn & ",Address_Addr2"
                    sqlValue = sqlValue & ",@Address_Addr2"
                End If
                If Address_Addr3 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr3", Address_Addr3)
                    sqlColumn = sqlColumn & ",Address_Addr3"
                    sqlValue = sqlValue & ",@Address_Addr3"
                End If
                If Address_Addr4 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr4", Address_Addr4)
                    sqlColumn = sqlColumn & ",Address_Addr4"
                    sqlValue = sqlValue & ",@Address_Addr4"
                End If
                If Address_Addr5 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr5", Address_Addr5)
                    sqlColumn = sqlColumn & ",Address_Addr5"
                    sqlValue = sqlValue & ",@Address_Addr5"
                End If
                If Address_City <> "" Then
                    .Parameters.AddWithValue("@Address_City", Address_City)
                    sqlColumn = sqlColumn & ",Address_City"
                    sqlValue = sqlValue & ",@Address_City"
                End If
                If Address_State <> "" Then
                    .Parameters.AddWithValue("@Address_State", Address_State)
                    sqlColumn = sqlColumn & ",Address_State"
                    sqlValue = sqlValue & ",@Address_State"
                End If
                If Address_PostalCode <> "" Then
                    .Parameters.AddWithValue("@Address_PostalCode", Address_PostalCode)
                    sqlColumn = sqlColumn & ",Address_PostalCode"
                    sqlValue = sqlValue & ",@Address_PostalCode"
                End If
                If Address_Country <> "" Then
                    .Parameters.AddWithValue("@Address_Country", Address_Country)
                    sqlColumn = sqlColumn & ",Address_Country"
                    sqlValue = sqlValue & ",@Address_Country"
                End If
                If Address_Note <> "" Then
                    .Parameters.AddWithValue("@Address_Note", Address_Note)
                    sqlColumn = sqlColumn & ",Address_Note"
                    sqlValue = sqlValue & ",@Address_Note"
                End If
                If LegalAddress_Addr1 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr1", LegalAddress_Addr1)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr1"
                    sqlValue = sqlValue & ",@LegalAddress_Addr1"
                End If
                If LegalAddress_Addr2 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr2", LegalAddress_Addr2)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr2"
                    sqlValue = sqlValue & ",@LegalAddress_Addr2"
                End If
                If LegalAddress_Addr3 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr3", LegalAddress_Addr3)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr3"
                    sqlValue = sqlValue & ",@LegalAddress_Addr3"
                End If
                If LegalAddress_Addr4 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr4", LegalAddress_Addr4)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr4"
                    sqlValue = sqlValue & ",@LegalAddress_Addr4"
                End If
                If LegalAddress_Addr5 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr5", LegalAddress_Addr5)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr5"
                    sqlValue = sqlValue & ",@LegalAddress_Addr5"
                End If
                If LegalAddress_City <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_City", LegalAddress_City)
                    sqlColumn = sqlColumn & ",LegalAddress_City"
                    sqlValue = sqlValue & ",@LegalAddress_City"
                End If
                If LegalAddress_State <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_State", LegalAddress_State)
                    sqlColumn = sqlColumn & ",LegalAddress_State"
                    sqlValue = sqlValue & ",@LegalAddress_State"
                End If
                If LegalAddress_PostalCode <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_PostalCode", LegalAddress_PostalCode)
                    sqlColumn = sqlColumn & ",LegalAddress_PostalCode"
                    sqlValue = sqlValue & ",@LegalAddress_PostalCode"
                End If
                If LegalAddress_Country <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Country", LegalAddress_Country)
                    sqlColumn = sqlColumn & ",LegalAddress_Country"
                    sqlValue = sqlValue & ",@LegalAddress_Country"
                End If
                If LegalAddress_Note <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Note", LegalAddress_Note)
                    sqlColumn = sqlColumn & ",LegalAddress_Note"
                    sqlValue = sqlValue & ",@LegalAddress_Note"
                End If
                If AddressCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr1", AddressCust_Addr1)
                    sqlColumn = sqlColumn & ",AddressCust_Addr1"
                    sqlValue = sqlValue & ",@AddressCust_Addr1"
                End If
                If AddressCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr2", AddressCust_Addr2)
                    sqlColumn = sqlColumn & ",AddressCust_Addr2"
                    sqlValue = sqlValue & ",@AddressCust_Addr2"
                End If
                If AddressCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr3", AddressCust_Addr3)
                    sqlColumn = sqlColumn & ",AddressCust_Addr3"
                    sqlValue = sqlValue & ",@AddressCust_Addr3"
                End If
                If AddressCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr4", AddressCust_Addr4)
                    sqlColumn = sqlColumn & ",AddressCust_Addr4"
                    sqlValue = sqlValue & ",@AddressCust_Addr4"
                End If
                If AddressCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr5", AddressCust_Addr5)
                    sqlColumn = sqlColumn & ",AddressCust_Addr5"
                    sqlValue = sqlValue & ",@AddressCust_Addr5"
                End If
                If AddressCust_City <> "" Then
                    .Parameters.AddWithValue("@AddressCust_City", AddressCust_City)
                    sqlColumn = sqlColumn & ",AddressCust_City"
                    sqlValue = sqlValue & ",@AddressCust_City"
                End If
                If AddressCust_State <> "" Then
                    .Parameters.AddWithValue("@AddressCust_State", AddressCust_State)
                    sqlColumn = sqlColumn & ",AddressCust_State"
                    sqlValue = sqlValue & ",@AddressCust_State"
                End If
                If AddressCust_PostalCode <> "" Then
                    .Parameters.AddWithValue("@AddressCust_PostalCode", AddressCust_PostalCode)
                    sqlColumn = sqlColumn & ",AddressCust_PostalCode"
                    sqlValue = sqlValue & ",@AddressCust_PostalCode"
                End If
                If AddressCust_Country <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Country", AddressCust_Country)
                    sqlColumn = sqlColumn & ",AddressCust_Country"
                    sqlValue = sqlValue & ",@AddressCust_Country"
                End If
                If AddressCust_Note <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Note", AddressCust_Note)
                    sqlColumn = sqlColumn & ",AddressCust_Note"
                    sqlValue = sqlValue & ",@AddressCust_Note"
                End If
                If AddressBlockCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr1", AddressBlockCust_Addr1)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr1"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr1"
                End If
                If AddressBlockCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr2", AddressBlockCust_Addr2)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr2"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr2"
                End If
                If AddressBlockCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr3", AddressBlockCust_Addr3)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr3"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr3"
                End If
                If AddressBlockCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr4", AddressBlockCust_Addr4)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr4"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr4"
                End If
                If AddressBlockCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr5", AddressBlockCust_Addr5)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr5"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr5"
                End If
                If Phone <> "" Then
                    .Parameters.AddWithValue("@Phone", Phone)
                    sqlColumn = sqlColumn & ",Phone"
                    sqlValue = sqlValue & ",@Phone"
                End If
                If Fax <> "" Then
                    .Parameters.AddWithValue("@Fax", Fax)
                    sqlColumn = sqlColumn & ",Fax"
                    sqlValue = sqlValue & ",@Fax"
                End If
                If Email <> "" Then
                    .Parameters.AddWithValue("@Email", Email)
                    sqlColumn = sqlColumn & ",Email"
                    sqlValue = sqlValue & ",@Email"
                End If
                If CompanyWebSite <> "" Then
                    .Parameters.AddWithValue("@CompanyWebSite", CompanyWebSite)
                    sqlColumn = sqlColumn & ",CompanyWebSite"
                    sqlValue = sqlValue & ",@CompanyWebSite"
                End If
                If FirstMonthFiscalYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthFiscalYear", FirstMonthFiscalYear)
                    sqlColumn = sqlColumn & ",FirstMonthFiscalYear"
                    sqlValue = sqlValue & ",@FirstMonthFiscalYear"
                End If
                If FirstMonthIncomeTaxYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthIncomeTaxYear", FirstMonthIncomeTaxYear)
                    sqlColumn = sqlColumn & ",FirstMonthIncomeTaxYear"
                    sqlValue = sqlValue & ",@FirstMonthIncomeTaxYear"
                End If
                If CompanyType <> "" Then
                    .Parameters.AddWithValue("@CompanyType", CompanyType)
                    sqlColumn = sqlColumn & ",CompanyType"
                    sqlValue = sqlValue & ",@CompanyType"
                End If
                If EIN <> "" Then
                    .Parameters.AddWithValue("@EIN", EIN)
                    sqlColumn = sqlColumn & ",EIN"
                    sqlValue = sqlValue & ",@EIN"
                End If
                If SSN <> "" Then
                    .Parameters.AddWithValue("@SSN", SSN)
                    sqlColumn = sqlColumn & ",SSN"
                    sqlValue = sqlValue & ",@SSN"
                End If
                If TaxForm <> "" Then
                    .Parameters.AddWithValue("@TaxForm", TaxForm)
                    sqlColumn = sqlColumn & ",TaxForm"
                    sqlValue = sqlValue & ",@TaxForm"
                End If
                If SubscribedServices <> "" Then
                    .Parameters.AddWithValue("@SubscribedServices", SubscribedServices)
                    sqlColumn = sqlColumn & ",SubscribedServices"
                    sqlValue = sqlValue & ",@SubscribedServices"
                End If
                If AccountantCopy <> "" Then
                    ' After a complete WalkCompanyRet this field is "True" or "False". If the walk
                    ' stopped before that point, the field keeps its previous value, which is
                    ' empty on a fresh instance and then skipped by this test.
                    .Parameters.AddWithValue("@AccountantCopy", Convert.ToBoolean(AccountantCopy))
                    sqlColumn = sqlColumn & ",AccountantCopy"
                    sqlValue = sqlValue & ",@AccountantCopy"
                End If
                ' Example: with only IsSampleCompany and CompanyName set, this yields "INSERT INTO
                ' company ( IsSampleCompany,CompanyName ) VALUES ( @IsSampleCompany,@CompanyName
                ' )".
                sql = sql & sqlColumn.TrimStart(","c) & " ) VALUES ( " & sqlValue.TrimStart(","c) & " )"
                ' Runs on the connection checked in Populate. This writer neither opens nor closes
                ' it, so it must be called while that connection is already open.
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                ' When every field is empty, both lists are empty and the text becomes "INSERT
                ' INTO company (  ) VALUES (  )". After a complete walk this cannot happen,
                ' because AccountantCopy is then always "True" or "False".
                .CommandText = sql


                ' A failure here, such as a value that does not fit its column, skips the Dispose
                ' and the gRowsAdded count that follow and goes straight to the Catch.
                Dim RowCount As Object = commandAccess.ExecuteNonQuery()
                ' Disposed here on success and in the Catch on failure, so the command is released
                ' on both paths.
                commandAccess.Dispose()
                ' Raised only after ExecuteNonQuery returns without an exception.
                gRowsAdded += 1
            End With

        Catch ex As Exception
            ' commandAccess is declared outside this class. If the failure came before the New
            ' above, it may be Nothing or still hold a command from an earlier call, and the IsNot
            ' Nothing test stops a second exception when it is Nothing.
            If commandAccess IsNot Nothing Then commandAccess.Dispose()
            ' The logged statement holds only column names and placeholders. Field values travel
            ' as parameters and are not part of sql.
            glog.LogEntry(gError, "Error Populating Access db. " & sql & " " & ex.Message, gMyName, False)
            ' The log line carries the statement text, while NewError carries only the exception
            ' message. The error list therefore shows which writer failed but not which columns
            ' were in the insert.
            NewError(Company.TableNameQB, "Populating Access", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same steps as the Access writer, run on oConnSQL with named "@" parameters.
    ''' SendResponseToDatabase calls it for both the SqlServer and the Azure database types.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sql As String = ""
        Dim sqlColumn As String = ""
        Dim sqlValue As String = ""
        Try
            ' Runs first, as in the Access writer. A later conversion or insert failure leaves the
            ' table without the row this call was meant to write.
            DeleteRecordFromDB(Company.TableNameDB, True)
            ' Counted before the insert; a failed insert still shows as sent in RecordEvent.
            gRecordSent += 1
            sql = ""
            RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
            sqlColumn = "" : sqlValue = ""
            sql = "INSERT INTO company ( "
            ' SqlClient binds by parameter name, so the order of the Add calls does not matter
            ' here as it does for Access. Each name must match its placeholder exactly, "@"
            ' included.
            commandSQL = New Data.SqlClient.SqlCommand
            With commandSQL
                .Parameters.Clear()

                If IsSampleCompany <> "" Then
                    ' Passed as a Boolean, so AddWithValue infers a bit parameter. The string
                    ' fields below are inferred as nvarchar.
                    .Parameters.AddWithValue("@IsSampleCompany", Convert.ToBoolean(IsSampleCompany))
                    sqlColumn = sqlColumn & "IsSampleCompany"
                    sqlValue = sqlValue & "@IsSampleCompany"
                End If
                If CompanyName <> "" Then
                    ' AddWithValue also sizes each nvarchar parameter from the length of its
                    ' value, so the parameter definitions follow the text of each response.
                    .Parameters.AddWithValue("@CompanyName", CompanyName)
                    sqlColumn = sqlColumn & ",CompanyName"
                    sqlValue = sqlValue & ",@CompanyName"
                End If
                If LegalCompanyName <> "" Then
                    .Parameters.AddWithValue("@LegalCompanyName", LegalCompanyName)
                    sqlColumn = sqlColumn & ",LegalCompanyName"
                    sqlValue = sqlValue & ",@LegalCompanyName"
                End If
                If Address_Addr1 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr1", Address_Addr1)
                    sqlColumn = sqlColumn & ",Address_Addr1"
                    sqlValue = sqlValue & ",@Address_Addr1"
                End If
                If Address_Addr2 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr2", Address_Addr2)
                    sqlColumn = sqlColumn & ",Address_Addr2"
                    sqlValue = sqlValue & ",@Address_Addr2"
                End If
                If Address_Addr3 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr3", Address_Addr3)
                    sqlColumn = sqlColumn & ",Address_Addr3"
                    sqlValue = sqlValue & ",@Address_Addr3"
                End If
                If Address_Addr4 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr4", Address_Addr4)
                    sqlColumn = sqlColumn & ",Address_Addr4"
                    sqlValue = sqlValue & ",@Address_Addr4"
                End If
                If Address_Addr5 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr5", Address_Addr5)
                    sqlColumn = sqlColumn & ",Address_Addr5"
                    sqlValue = sqlValue & ",@Address_Addr5"
                End If
                If Address_City <> "" Then
                    .Parameters.AddWithValue("@Address_City", Address_City)
                    sqlColumn = sqlColumn & ",Address_City"
                    sqlValue = sqlValue & ",@Address_City"
                End If
                If Address_State <> "" Then
                    .Parameters.AddWithValue("@Address_State", Address_State)
                    sqlColumn = sqlColumn & ",Address_State"
                    sqlValue = sqlValue & ",@Address_State"
                End If
                If Address_PostalCode <> "" Then
                    .Parameters.AddWithValue("@Address_PostalCode", Address_PostalCode)
                    sqlColumn = sqlColumn & ",Address_PostalCode"
                    sqlValue = sqlValue & ",@Address_PostalCode"
                End If
                If Address_Country <> "" Then
                    .Parameters.AddWithValue("@Address_Country", Address_Country)
                    sqlColumn = sqlColumn & ",Address_Country"
                    sqlValue = sqlValue & ",@Address_Country"
                End If
                If Address_Note <> "" Then
                    .Parameters.AddWithValue("@Address_Note", Address_Note)
                    sqlColumn = sqlColumn & ",Address_Note"
                    sqlValue = sqlValue & ",@Address_Note"
                End If
                If LegalAddress_Addr1 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr1", LegalAddress_Addr1)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr1"
                    sqlValue = sqlValue & ",@LegalAddress_Addr1"
                End If
                If LegalAddress_Addr2 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr2", LegalAddress_Addr2)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr2"
                    sqlValue = sqlValue & ",@LegalAddress_Addr2"
                End If
                If LegalAddress_Addr3 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr3", LegalAddress_Addr3)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr3"
                    sqlValue = sqlValue & ",@LegalAddress_Addr3"
                End If
                If LegalAddress_Addr4 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr4", LegalAddress_Addr4)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr4"
                    sqlValue = sqlValue & ",@LegalAddress_Addr4"
                End If
                If LegalAddress_Addr5 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr5", LegalAddress_Addr5)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr5"
                    sqlValue = sqlValue & ",@LegalAddress_Addr5"
                End If
                If LegalAddress_City <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_City", LegalAddress_City)
                    sqlColumn = sqlColumn & ",LegalAddress_City"
                    sqlValue = sqlValue & ",@LegalAddress_City"
                End If
                If LegalAddress_State <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_State", LegalAddress_State)
                    sqlColumn = sqlColumn & ",LegalAddress_State"
                    sqlValue = sqlValue & ",@LegalAddress_State"
                End If
                If LegalAddress_PostalCode <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_PostalCode", LegalAddress_PostalCode)
                    sqlColumn = sqlColumn & ",LegalAddress_PostalCode"
                    sqlValue = sqlValue & ",@LegalAddress_PostalCode"
                End If
                If LegalAddress_Country <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Country", LegalAddress_Country)
                    sqlColumn = sqlColumn & ",LegalAddress_Country"
                    sqlValue = sqlValue & ",@LegalAddress_Country"
                End If
                If LegalAddress_Note <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Note", LegalAddress_Note)
                    sqlColumn = sqlColumn & ",LegalAddress_Note"
                    sqlValue = sqlValue & ",@LegalAddress_Note"
                End If
                If AddressCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr1", AddressCust_Addr1)
                    sqlColumn = sqlColumn & ",AddressCust_Addr1"
                    sqlValue = sqlValue & ",@AddressCust_Addr1"
                End If
                If AddressCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr2", AddressCust_Addr2)
                    sqlColumn = sqlColumn & ",AddressCust_Addr2"
                    sqlValue = sqlValue & ",@AddressCust_Addr2"
                End If
                If AddressCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr3", AddressCust_Addr3)
                    sqlColumn = sqlColumn & ",AddressCust_Addr3"
                    sqlValue = sqlValue & ",@AddressCust_Addr3"
                End If
                If AddressCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr4", AddressCust_Addr4)
                    sqlColumn = sqlColumn & ",AddressCust_Addr4"
                    sqlValue = sqlValue & ",@AddressCust_Addr4"
                End If
                If AddressCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr5", AddressCust_Addr5)
                    sqlColumn = sqlColumn & ",AddressCust_Addr5"
                    sqlValue = sqlValue & ",@AddressCust_Addr5"
                End If
                If AddressCust_City <> "" Then
                    .Parameters.AddWithValue("@AddressCust_City", AddressCust_City)
                    sqlColumn = sqlColumn & ",AddressCust_City"
                    sqlValue = sqlValue & ",@AddressCust_City"
                End If
                If AddressCust_State <> "" Then
                    .Parameters.AddWithValue("@AddressCust_State", AddressCust_State)
                    sqlColumn = sqlColumn & ",AddressCust_State"
                    sqlValue = sqlValue & ",@AddressCust_State"
                End If
                If AddressCust_PostalCode <> "" Then
                    .Parameters.AddWithValue("@AddressCust_PostalCode", AddressCust_PostalCode)
                    sqlColumn = sqlColumn & ",AddressCust_PostalCode"
                    sqlValue = sqlValue & ",@AddressCust_PostalCode"
                End If
                If AddressCust_Country <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Country", AddressCust_Country)
                    sqlColumn = sqlColumn & ",AddressCust_Country"
                    sqlValue = sqlValue & ",@AddressCust_Country"
                End If
                If AddressCust_Note <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Note", AddressCust_Note)
                    sqlColumn = sqlColumn & ",AddressCust_Note"
                    sqlValue = sqlValue & ",@AddressCust_Note"
                End If
                If AddressBlockCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr1", AddressBlockCust_Addr1)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr1"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr1"
                End If
                If AddressBlockCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr2", AddressBlockCust_Addr2)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr2"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr2"
                End If
                If AddressBlockCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr3", AddressBlockCust_Addr3)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr3"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr3"
                End If
                If AddressBlockCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr4", AddressBlockCust_Addr4)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr4"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr4"
                End If
                If AddressBlockCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr5", AddressBlockCust_Addr5)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr5"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr5"
                End If
                If Phone <> "" Then
                    .Parameters.AddWithValue("@Phone", Phone)
                    sqlColumn = sqlColumn & ",Phone"
                    sqlValue = sqlValue & ",@Phone"
                End If
                If Fax <> "" Then
                    .Parameters.AddWithValue("@Fax", Fax)
                    sqlColumn = sqlColumn & ",Fax"
                    sqlValue = sqlValue & ",@Fax"
                End If
                If Email <> "" Then
                    .Parameters.AddWithValue("@Email", Email)
                    sqlColumn = sqlColumn & ",Email"
                    sqlValue = sqlValue & ",@Email"
                End If
                If CompanyWebSite <> "" Then
                    .Parameters.AddWithValue("@CompanyWebSite", CompanyWebSite)
                    sqlColumn = sqlColumn & ",CompanyWebSite"
                    sqlValue = sqlValue & ",@CompanyWebSite"
                End If
                If FirstMonthFiscalYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthFiscalYear", FirstMonthFiscalYear)
                    sqlColumn = sqlColumn & ",FirstMonthFiscalYear"
                    sqlValue = sqlValue & ",@FirstMonthFiscalYear"
                End If
                If FirstMonthIncomeTaxYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthIncomeTaxYear", FirstMonthIncomeTaxYear)
                    sqlColumn = sqlColumn & ",FirstMonthIncomeTaxYear"
                    sqlValue = sqlValue & ",@FirstMonthIncomeTaxYear"
                End If
                If CompanyType <> "" Then
                    .Parameters.AddWithValue("@CompanyType", CompanyType)
                    sqlColumn = sqlColumn & ",CompanyType"
                    sqlValue = sqlValue & ",@CompanyType"
                End If
                If EIN <> "" Then
                    .Parameters.AddWithValue("@EIN", EIN)
                    sqlColumn = sqlColumn & ",EIN"
                    sqlValue = sqlValue & ",@EIN"
                End If
                If SSN <> "" Then
                    .Parameters.AddWithValue("@SSN", SSN)
                    sqlColumn = sqlColumn & ",SSN"
                    sqlValue = sqlValue & ",@SSN"
                End If
                If TaxForm <> "" Then
                    .Parameters.AddWithValue("@TaxForm", TaxForm)
                    sqlColumn = sqlColumn & ",TaxForm"
                    sqlValue = sqlValue & ",@TaxForm"
                End If
                If SubscribedServices <> "" Then
                    .Parameters.AddWithValue("@SubscribedServices", SubscribedServices)
                    sqlColumn = sqlColumn & ",SubscribedServices"
                    sqlValue = sqlValue & ",@SubscribedServices"
                End If
                If AccountantCopy <> "" Then
                    ' Same conversion rules as IsSampleCompany: only "true" or "false" in any case
                    ' is accepted, and anything else throws before the insert runs.
                    .Parameters.AddWithValue("@AccountantCopy", Convert.ToBoolean(AccountantCopy))
                    sqlColumn = sqlColumn & ",AccountantCopy"
                    sqlValue = sqlValue & ",@AccountantCopy"
                End If
                ' Same statement shape as the Access writer, with "@" placeholders, e.g. "INSERT
                ' INTO company ( IsSampleCompany,Phone ) VALUES ( @IsSampleCompany,@Phone )".
                sql = sql & sqlColumn.TrimStart(","c) & " ) VALUES ( " & sqlValue.TrimStart(","c) & " )"
                ' Like the Access writer, this relies on oConnSQL already being open. A closed
                ' connection makes ExecuteNonQuery throw into the Catch, which logs the failure,
                ' and the method returns normally.
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sql


                ' On success, gRowsAdded rises by one for this single row, matching the one added
                ' to gRecordSent before the insert.
                Dim RowCount As Object = commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
                gRowsAdded += 1
            End With

        Catch ex As Exception
            ' The command already exists once parameters are being built, so a Boolean conversion
            ' failure in one of the flag blocks is also released here.
            If commandSQL IsNot Nothing Then commandSQL.Dispose()
            ' If DeleteRecordFromDB throws, sql is still empty at this point, so only the message
            ' is logged.
            glog.LogEntry(gError, "Error Populating Sql server db. " & sql & " " & ex.Message, gMyName, False)
            NewError(Company.TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same steps as the other writers, run on oConnMySQL through MySqlCommand. The two
    ''' flag fields are converted to Boolean exactly as for SQL Server.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim sql As String = ""
        Dim sqlColumn As String = ""
        Dim sqlValue As String = ""
        Try
            ' Runs before the insert on this path too, so a failure further down leaves the table
            ' without the company row.
            DeleteRecordFromDB(Company.TableNameDB, True)
            ' Counted before the insert, as in the other writers. A failed insert still adds one
            ' here but none to gRowsAdded, so the two counters differ by one after such a failure.
            gRecordSent += 1
            sql = ""
            RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
            sqlColumn = "" : sqlValue = ""
            sql = "INSERT INTO company ( "
            ' MySqlCommand binds "@" parameters by name, so, as with SQL Server, the names must
            ' match the placeholders while the order is free.
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
            With commandMySQL
                .Parameters.Clear()

                If IsSampleCompany <> "" Then
                    ' Sent as a Boolean, converted under the same rules as the other writers;
                    ' non-Boolean text throws and nothing is inserted.
                    .Parameters.AddWithValue("@IsSampleCompany", Convert.ToBoolean(IsSampleCompany))
                    sqlColumn = sqlColumn & "IsSampleCompany"
                    sqlValue = sqlValue & "@IsSampleCompany"
                End If
                If CompanyName <> "" Then
                    .Parameters.AddWithValue("@CompanyName", CompanyName)
                    sqlColumn = sqlColumn & ",CompanyName"
                    sqlValue = sqlValue & ",@CompanyName"
                End If
                If LegalCompanyName <> "" Then
                    .Parameters.AddWithValue("@LegalCompanyName", LegalCompanyName)
                    sqlColumn = sqlColumn & ",LegalCompanyName"
                    sqlValue = sqlValue & ",@LegalCompanyName"
                End If
                If Address_Addr1 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr1", Address_Addr1)
                    sqlColumn = sqlColumn & ",Address_Addr1"
                    sqlValue = sqlValue & ",@Address_Addr1"
                End If
                If Address_Addr2 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr2", Address_Addr2)
                    sqlColumn = sqlColumn & ",Address_Addr2"
                    sqlValue = sqlValue & ",@Address_Addr2"
                End If
                If Address_Addr3 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr3", Address_Addr3)
                    sqlColumn = sqlColumn & ",Address_Addr3"
                    sqlValue = sqlValue & ",@Address_Addr3"
                End If
                If Address_Addr4 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr4", Address_Addr4)
                    sqlColumn = sqlColumn & ",Address_Addr4"
                    sqlValue = sqlValue & ",@Address_Addr4"
                End If
                If Address_Addr5 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr5", Address_Addr5)
                    sqlColumn = sqlColumn & ",Address_Addr5"
                    sqlValue = sqlValue & ",@Address_Addr5"
                End If
                If Address_City <> "" Then
                    .Parameters.AddWithValue("@Address_City", Address_City)
                    sqlColumn = sqlColumn & ",Address_City"
                    sqlValue = sqlValue & ",@Address_City"
                End If
                If Address_State <> "" Then
                    .Parameters.AddWithValue("@Address_State", Address_State)
                    sqlColumn = sqlColumn & ",Address_State"
                    sqlValue = sqlValue & ",@Address_State"
                End If
                If Address_PostalCode <> "" Then
                    .Parameters.AddWithValue("@Address_PostalCode", Address_PostalCode)
                    sqlColumn = sqlColumn & ",Address_PostalCode"
                    sqlValue = sqlValue & ",@Address_PostalCode"
                End If
                If Address_Country <> "" Then
                    .Parameters.AddWithValue("@Address_Country", Address_Country)
                    sqlColumn = sqlColumn & ",Address_Country"
                    sqlValue = sqlValue & ",@Address_Country"
                End If
                If Address_Note <> "" Then
                    .Parameters.AddWithValue("@Address_Note", Address_Note)
                    sqlColumn = sqlColumn & ",Address_Note"
                    sqlValue = sqlValue & ",@Address_Note"
                End If
                If LegalAddress_Addr1 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr1", LegalAddress_Addr1)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr1"
                    sqlValue = sqlValue & ",@LegalAddress_Addr1"
                End If
                If LegalAddress_Addr2 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr2", LegalAddress_Addr2)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr2"
                    sqlValue = sqlValue & ",@LegalAddress_Addr2"
                End If
                If LegalAddress_Addr3 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr3", LegalAddress_Addr3)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr3"
                    sqlValue = sqlValue & ",@LegalAddress_Addr3"
                End If
                If LegalAddress_Addr4 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr4", LegalAddress_Addr4)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr4"
                    sqlValue = sqlValue & ",@LegalAddress_Addr4"
                End If
                If LegalAddress_Addr5 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr5", LegalAddress_Addr5)
                    sqlColumn = sqlColumn & ",LegalAddress_Addr5"
                    sqlValue = sqlValue & ",@LegalAddress_Addr5"
                End If
                If LegalAddress_City <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_City", LegalAddress_City)
                    sqlColumn = sqlColumn & ",LegalAddress_City"
                    sqlValue = sqlValue & ",@LegalAddress_City"
                End If
                If LegalAddress_State <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_State", LegalAddress_State)
                    sqlColumn = sqlColumn & ",LegalAddress_State"
                    sqlValue = sqlValue & ",@LegalAddress_State"
                End If
                If LegalAddress_PostalCode <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_PostalCode", LegalAddress_PostalCode)
                    sqlColumn = sqlColumn & ",LegalAddress_PostalCode"
                    sqlValue = sqlValue & ",@LegalAddress_PostalCode"
                End If
                If LegalAddress_Country <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Country", LegalAddress_Country)
                    sqlColumn = sqlColumn & ",LegalAddress_Country"
                    sqlValue = sqlValue & ",@LegalAddress_Country"
                End If
                If LegalAddress_Note <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Note", LegalAddress_Note)
                    sqlColumn = sqlColumn & ",LegalAddress_Note"
                    sqlValue = sqlValue & ",@LegalAddress_Note"
                End If
                If AddressCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr1", AddressCust_Addr1)
                    sqlColumn = sqlColumn & ",AddressCust_Addr1"
                    sqlValue = sqlValue & ",@AddressCust_Addr1"
                End If
                If AddressCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr2", AddressCust_Addr2)
                    sqlColumn = sqlColumn & ",AddressCust_Addr2"
                    sqlValue = sqlValue & ",@AddressCust_Addr2"
                End If
                If AddressCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr3", AddressCust_Addr3)
                    sqlColumn = sqlColumn & ",AddressCust_Addr3"
                    sqlValue = sqlValue & ",@AddressCust_Addr3"
                End If
                If AddressCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr4", AddressCust_Addr4)
                    sqlColumn = sqlColumn & ",AddressCust_Addr4"
                    sqlValue = sqlValue & ",@AddressCust_Addr4"
                End If
                If AddressCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr5", AddressCust_Addr5)
                    sqlColumn = sqlColumn & ",AddressCust_Addr5"
                    sqlValue = sqlValue & ",@AddressCust_Addr5"
                End If
                If AddressCust_City <> "" Then
                    .Parameters.AddWithValue("@AddressCust_City", AddressCust_City)
                    sqlColumn = sqlColumn & ",AddressCust_City"
                    sqlValue = sqlValue & ",@AddressCust_City"
                End If
                If AddressCust_State <> "" Then
                    .Parameters.AddWithValue("@AddressCust_State", AddressCust_State)
                    sqlColumn = sqlColumn & ",AddressCust_State"
                    sqlValue = sqlValue & ",@AddressCust_State"
                End If
                If AddressCust_PostalCode <> "" Then
                    .Parameters.AddWithValue("@AddressCust_PostalCode", AddressCust_PostalCode)
                    sqlColumn = sqlColumn & ",AddressCust_PostalCode"
                    sqlValue = sqlValue & ",@AddressCust_PostalCode"
                End If
                If AddressCust_Country <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Country", AddressCust_Country)
                    sqlColumn = sqlColumn & ",AddressCust_Country"
                    sqlValue = sqlValue & ",@AddressCust_Country"
                End If
                If AddressCust_Note <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Note", AddressCust_Note)
                    sqlColumn = sqlColumn & ",AddressCust_Note"
                    sqlValue = sqlValue & ",@AddressCust_Note"
                End If
                If AddressBlockCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr1", AddressBlockCust_Addr1)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr1"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr1"
                End If
                If AddressBlockCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr2", AddressBlockCust_Addr2)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr2"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr2"
                End If
                If AddressBlockCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr3", AddressBlockCust_Addr3)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr3"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr3"
                End If
                If AddressBlockCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr4", AddressBlockCust_Addr4)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr4"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr4"
                End If
                If AddressBlockCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr5", AddressBlockCust_Addr5)
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr5"
                    sqlValue = sqlValue & ",@AddressBlockCust_Addr5"
                End If
                If Phone <> "" Then
                    .Parameters.AddWithValue("@Phone", Phone)
                    sqlColumn = sqlColumn & ",Phone"
                    sqlValue = sqlValue & ",@Phone"
                End If
                If Fax <> "" Then
                    .Parameters.AddWithValue("@Fax", Fax)
                    sqlColumn = sqlColumn & ",Fax"
                    sqlValue = sqlValue & ",@Fax"
                End If
                If Email <> "" Then
                    .Parameters.AddWithValue("@Email", Email)
                    sqlColumn = sqlColumn & ",Email"
                    sqlValue = sqlValue & ",@Email"
                End If
                If CompanyWebSite <> "" Then
                    .Parameters.AddWithValue("@CompanyWebSite", CompanyWebSite)
                    sqlColumn = sqlColumn & ",CompanyWebSite"
                    sqlValue = sqlValue & ",@CompanyWebSite"
                End If
                If FirstMonthFiscalYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthFiscalYear", FirstMonthFiscalYear)
                    sqlColumn = sqlColumn & ",FirstMonthFiscalYear"
                    sqlValue = sqlValue & ",@FirstMonthFiscalYear"
                End If
                If FirstMonthIncomeTaxYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthIncomeTaxYear", FirstMonthIncomeTaxYear)
                    sqlColumn = sqlColumn & ",FirstMonthIncomeTaxYear"
                    sqlValue = sqlValue & ",@FirstMonthIncomeTaxYear"
                End If
                If CompanyType <> "" Then
                    .Parameters.AddWithValue("@CompanyType", CompanyType)
                    sqlColumn = sqlColumn & ",CompanyType"
                    sqlValue = sqlValue & ",@CompanyType"
                End If
                If EIN <> "" Then
                    .Parameters.AddWithValue("@EIN", EIN)
                    sqlColumn = sqlColumn & ",EIN"
                    sqlValue = sqlValue & ",@EIN"
                End If
                If SSN <> "" Then
                    .Parameters.AddWithValue("@SSN", SSN)
                    sqlColumn = sqlColumn & ",SSN"
                    sqlValue = sqlValue & ",@SSN"
                End If
                If TaxForm <> "" Then
                    .Parameters.AddWithValue("@TaxForm", TaxForm)
                    sqlColumn = sqlColumn & ",TaxForm"
                    sqlValue = sqlValue & ",@TaxForm"
                End If
                If SubscribedServices <> "" Then
                    .Parameters.AddWithValue("@SubscribedServices", SubscribedServices)
                    sqlColumn = sqlColumn & ",SubscribedServices"
                    sqlValue = sqlValue & ",@SubscribedServices"
                End If
                If AccountantCopy <> "" Then
                    ' After a complete walk this converts the normalized "True" or "False", so the
                    ' conversion cannot fail on that path. Only a value assigned directly to the
                    ' public field could make it throw.
                    .Parameters.AddWithValue("@AccountantCopy", Convert.ToBoolean(AccountantCopy))
                    sqlColumn = sqlColumn & ",AccountantCopy"
                    sqlValue = sqlValue & ",@AccountantCopy"
                End If
                ' Example: with IsSampleCompany and Email set, this yields "INSERT INTO company (
                ' IsSampleCompany,Email ) VALUES ( @IsSampleCompany,@Email )".
                sql = sql & sqlColumn.TrimStart(","c) & " ) VALUES ( " & sqlValue.TrimStart(","c) & " )"
                ' Relies on the connection checked in Populate. This writer neither opens nor
                ' closes it.
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sql


                Dim RowCount As Object = commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
                gRowsAdded += 1
            End With

        Catch ex As Exception
            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
            ' The sql in the message holds placeholders only, never the field values.
            glog.LogEntry(gError, "Error Populating MySQL server db. " & sql & " " & ex.Message, gMyName, False)
            NewError(Company.TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same steps as the other writers, run on oConnOracle with ":" placeholders and
    ''' OracleParameter objects instead of AddWithValue. The two flag fields are bound as text here.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sql As String = ""
        Dim sqlColumn As String = ""
        Dim sqlValue As String = ""
        Try
            ' Runs before the insert, as in the other writers. An insert failure below leaves no
            ' company row.
            DeleteRecordFromDB(Company.TableNameDB, True)
            gRecordSent += 1
            sql = ""
            RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
            sqlColumn = "" : sqlValue = ""
            sql = "INSERT INTO company ( "
            ' ODP.NET binds by position unless BindByName is set, and it is not set here. The Add
            ' calls below must stay in the same order as the ":name" placeholders appended to
            ' sqlValue.
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
            With commandOracle
                .Parameters.Clear()

                If IsSampleCompany <> "" Then
                    ' Unlike the other three writers, Oracle receives the raw response text here,
                    ' not a Boolean, so the column gets the string as received. The parameter name
                    ' carries no colon; the colon appears only in the SQL text.
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsSampleCompany", IsSampleCompany))
                    sqlColumn = sqlColumn & "IsSampleCompany"
                    sqlValue = sqlValue & ":IsSampleCompany"
                End If
                If CompanyName <> "" Then
                    ' Each OracleParameter takes its type from the .NET String value it is given,
                    ' so every column here, the two flag columns included, is sent as character
                    ' data.
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyName", CompanyName))
                    sqlColumn = sqlColumn & ",CompanyName"
                    sqlValue = sqlValue & ",:CompanyName"
                End If
                If LegalCompanyName <> "" Then
                    ' Positional example: with only CompanyName and LegalCompanyName set, the
                    ' parameters are added as CompanyName then LegalCompanyName, and the VALUES
                    ' list reads ":CompanyName,:LegalCompanyName". Moving one Add call without its
                    ' placeholder would swap the two values.
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalCompanyName", LegalCompanyName))
                    sqlColumn = sqlColumn & ",LegalCompanyName"
                    sqlValue = sqlValue & ",:LegalCompanyName"
                End If
                If Address_Addr1 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr1", Address_Addr1))
                    sqlColumn = sqlColumn & ",Address_Addr1"
                    sqlValue = sqlValue & ",:Address_Addr1"
                End If
                If Address_Addr2 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr2", Address_Addr2))
                    sqlColumn = sqlColumn & ",Address_Addr2"
                    sqlValue = sqlValue & ",:Address_Addr2"
                End If
                If Address_Addr3 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr3", Address_Addr3))
                    sqlColumn = sqlColumn & ",Address_Addr3"
                    sqlValue = sqlValue & ",:Address_Addr3"
                End If
                If Address_Addr4 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr4", Address_Addr4))
                    sqlColumn = sqlColumn & ",Address_Addr4"
                    sqlValue = sqlValue & ",:Address_Addr4"
                End If
                If Address_Addr5 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr5", Address_Addr5))
                    sqlColumn = sqlColumn & ",Address_Addr5"
                    sqlValue = sqlValue & ",:Address_Addr5"
                End If
                If Address_City <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_City", Address_City))
                    sqlColumn = sqlColumn & ",Address_City"
                    sqlValue = sqlValue & ",:Address_City"
                End If
                If Address_State <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_State", Address_State))
                    sqlColumn = sqlColumn & ",Address_State"
                    sqlValue = sqlValue & ",:Address_State"
                End If
                If Address_PostalCode <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_PostalCode", Address_PostalCode))
                    sqlColumn = sqlColumn & ",Address_PostalCode"
                    sqlValue = sqlValue & ",:Address_PostalCode"
                End If
                If Address_Country <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Country", Address_Country))
                    sqlColumn = sqlColumn & ",Address_Country"
                    sqlValue = sqlValue & ",:Address_Country"
                End If
                If Address_Note <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Note", Address_Note))
                    sqlColumn = sqlColumn & ",Address_Note"
                    sqlValue = sqlValue & ",:Address_Note"
                End If
                If LegalAddress_Addr1 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalAddress_Addr1", LegalAddress_Addr1))
                    sqlColumn = sqlColumn & ",LegalAddress_Addr1"
                    sqlValue = sqlValue & ",:LegalAddress_Addr1"
                End If
                If LegalAddress_Addr2 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalAddress_Addr2", LegalAddress_Addr2))
                    sqlColumn = sqlColumn & ",LegalAddress_Addr2"
                    sqlValue = sqlValue & ",:LegalAddress_Addr2"
                End If
                If LegalAddress_Addr3 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalAddress_Addr3", LegalAddress_Addr3))
                    sqlColumn = sqlColumn & ",LegalAddress_Addr3"
                    sqlValue = sqlValue & ",:LegalAddress_Addr3"
                End If
                If LegalAddress_Addr4 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalAddress_Addr4", LegalAddress_Addr4))
                    sqlColumn = sqlColumn & ",LegalAddress_Addr4"
                    sqlValue = sqlValue & ",:LegalAddress_Addr4"
                End If
                If LegalAddress_Addr5 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalAddress_Addr5", LegalAddress_Addr5))
                    sqlColumn = sqlColumn & ",LegalAddress_Addr5"
                    sqlValue = sqlValue & ",:LegalAddress_Addr5"
                End If
                If LegalAddress_City <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalAddress_City", LegalAddress_City))
                    sqlColumn = sqlColumn & ",LegalAddress_City"
                    sqlValue = sqlValue & ",:LegalAddress_City"
                End If
                If LegalAddress_State <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalAddress_State", LegalAddress_State))
                    sqlColumn = sqlColumn & ",LegalAddress_State"
                    sqlValue = sqlValue & ",:LegalAddress_State"
                End If
                If LegalAddress_PostalCode <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalAddress_PostalCode", LegalAddress_PostalCode))
                    sqlColumn = sqlColumn & ",LegalAddress_PostalCode"
                    sqlValue = sqlValue & ",:LegalAddress_PostalCode"
                End If
                If LegalAddress_Country <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalAddress_Country", LegalAddress_Country))
                    sqlColumn = sqlColumn & ",LegalAddress_Country"
                    sqlValue = sqlValue & ",:LegalAddress_Country"
                End If
                If LegalAddress_Note <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LegalAddress_Note", LegalAddress_Note))
                    sqlColumn = sqlColumn & ",LegalAddress_Note"
                    sqlValue = sqlValue & ",:LegalAddress_Note"
                End If
                If AddressCust_Addr1 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressCust_Addr1", AddressCust_Addr1))
                    sqlColumn = sqlColumn & ",AddressCust_Addr1"
                    sqlValue = sqlValue & ",:AddressCust_Addr1"
                End If
                If AddressCust_Addr2 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressCust_Addr2", AddressCust_Addr2))
                    sqlColumn = sqlColumn & ",AddressCust_Addr2"
                    sqlValue = sqlValue & ",:AddressCust_Addr2"
                End If
                If AddressCust_Addr3 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressCust_Addr3", AddressCust_Addr3))
                    sqlColumn = sqlColumn & ",AddressCust_Addr3"
                    sqlValue = sqlValue & ",:AddressCust_Addr3"
                End If
                If AddressCust_Addr4 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressCust_Addr4", AddressCust_Addr4))
                    sqlColumn = sqlColumn & ",AddressCust_Addr4"
                    sqlValue = sqlValue & ",:AddressCust_Addr4"
                End If
                If AddressCust_Addr5 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressCust_Addr5", AddressCust_Addr5))
                    sqlColumn = sqlColumn & ",AddressCust_Addr5"
                    sqlValue = sqlValue & ",:AddressCust_Addr5"
                End If
                If AddressCust_City <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressCust_City", AddressCust_City))
                    sqlColumn = sqlColumn & ",AddressCust_City"
                    sqlValue = sqlValue & ",:AddressCust_City"
                End If
                If AddressCust_State <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressCust_State", AddressCust_State))
                    sqlColumn = sqlColumn & ",AddressCust_State"
                    sqlValue = sqlValue & ",:AddressCust_State"
                End If
                If AddressCust_PostalCode <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressCust_PostalCode", AddressCust_PostalCode))
                    sqlColumn = sqlColumn & ",AddressCust_PostalCode"
                    sqlValue = sqlValue & ",:AddressCust_PostalCode"
                End If
                If AddressCust_Country <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressCust_Country", AddressCust_Country))
                    sqlColumn = sqlColumn & ",AddressCust_Country"
                    sqlValue = sqlValue & ",:AddressCust_Country"
                End If
                If AddressCust_Note <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressCust_Note", AddressCust_Note))
                    sqlColumn = sqlColumn & ",AddressCust_Note"
                    sqlValue = sqlValue & ",:AddressCust_Note"
                End If
                If AddressBlockCust_Addr1 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressBlockCust_Addr1", AddressBlockCust_Addr1))
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr1"
                    sqlValue = sqlValue & ",:AddressBlockCust_Addr1"
                End If
                If AddressBlockCust_Addr2 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressBlockCust_Addr2", AddressBlockCust_Addr2))
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr2"
                    sqlValue = sqlValue & ",:AddressBlockCust_Addr2"
                End If
                If AddressBlockCust_Addr3 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressBlockCust_Addr3", AddressBlockCust_Addr3))
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr3"
                    sqlValue = sqlValue & ",:AddressBlockCust_Addr3"
                End If
                If AddressBlockCust_Addr4 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressBlockCust_Addr4", AddressBlockCust_Addr4))
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr4"
                    sqlValue = sqlValue & ",:AddressBlockCust_Addr4"
                End If
                If AddressBlockCust_Addr5 <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AddressBlockCust_Addr5", AddressBlockCust_Addr5))
                    sqlColumn = sqlColumn & ",AddressBlockCust_Addr5"
                    sqlValue = sqlValue & ",:AddressBlockCust_Addr5"
                End If
                If Phone <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Phone", Phone))
                    sqlColumn = sqlColumn & ",Phone"
                    sqlValue = sqlValue & ",:Phone"
                End If
                If Fax <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Fax", Fax))
                    sqlColumn = sqlColumn & ",Fax"
                    sqlValue = sqlValue & ",:Fax"
                End If
                If Email <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Email", Email))
                    sqlColumn = sqlColumn & ",Email"
                    sqlValue = sqlValue & ",:Email"
                End If
                If CompanyWebSite <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyWebSite", CompanyWebSite))
                    sqlColumn = sqlColumn & ",CompanyWebSite"
                    sqlValue = sqlValue & ",:CompanyWebSite"
                End If
                If FirstMonthFiscalYear <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FirstMonthFiscalYear", FirstMonthFiscalYear))
                    sqlColumn = sqlColumn & ",FirstMonthFiscalYear"
                    sqlValue = sqlValue & ",:FirstMonthFiscalYear"
                End If
                If FirstMonthIncomeTaxYear <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FirstMonthIncomeTaxYear", FirstMonthIncomeTaxYear))
                    sqlColumn = sqlColumn & ",FirstMonthIncomeTaxYear"
                    sqlValue = sqlValue & ",:FirstMonthIncomeTaxYear"
                End If
                If CompanyType <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyType", CompanyType))
                    sqlColumn = sqlColumn & ",CompanyType"
                    sqlValue = sqlValue & ",:CompanyType"
                End If
                If EIN <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EIN", EIN))
                    sqlColumn = sqlColumn & ",EIN"
                    sqlValue = sqlValue & ",:EIN"
                End If
                If SSN <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SSN", SSN))
                    sqlColumn = sqlColumn & ",SSN"
                    sqlValue = sqlValue & ",:SSN"
                End If
                If TaxForm <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxForm", TaxForm))
                    sqlColumn = sqlColumn & ",TaxForm"
                    sqlValue = sqlValue & ",:TaxForm"
                End If
                If SubscribedServices <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SubscribedServices", SubscribedServices))
                    sqlColumn = sqlColumn & ",SubscribedServices"
                    sqlValue = sqlValue & ",:SubscribedServices"
                End If
                If AccountantCopy <> "" Then
                    ' Also sent as text, "True" or "False", rather than converted to a Boolean as
                    ' in the other writers.
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountantCopy", AccountantCopy))
                    sqlColumn = sqlColumn & ",AccountantCopy"
                    sqlValue = sqlValue & ",:AccountantCopy"
                End If
                ' Example: with IsSampleCompany and CompanyName set, this yields "INSERT INTO
                ' company ( IsSampleCompany,CompanyName ) VALUES ( :IsSampleCompany,:CompanyName
                ' )".
                sql = sql & sqlColumn.TrimStart(","c) & " ) VALUES ( " & sqlValue.TrimStart(","c) & " )"
                ' Relies on oConnOracle having been checked in Populate. As in the other writers,
                ' the connection is neither opened nor closed here.
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sql


                Dim RowCount As Object = commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
                ' Counted only when ExecuteNonQuery returns, so gRowsAdded reflects inserts that
                ' ran without an exception.
                gRowsAdded += 1
            End With

        Catch ex As Exception
            If commandOracle IsNot Nothing Then commandOracle.Dispose()
            ' Logged with placeholders only. NewError records the same failure under the
            ' QuickBooks table name.
            glog.LogEntry(gError, "Error Populating Oracle  db. " & sql & " " & ex.Message, gMyName, False)
            NewError(Company.TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' gResponse must hold the full XML text. Malformed XML throws from LoadXml, is logged and
    ''' recorded, and leaves the fields unchanged.
    ''' </summary>
    Public Sub WalkCompanyQueryRs()
        ' Reads gResponse rather than a parameter, so it must run after SendRequestToQB has filled
        ' that global. Both query methods call it only after the status check has passed.
        Try
            glog.LogEntry(gInfo, "Parsing Company Response.", gMyName, False)
            ' A new XmlDocument is built on each call, so nothing from an earlier parse stays in
            ' the document. Only the instance fields carry values over between calls.
            Dim doc As XmlDocument = New XmlDocument()
            doc.LoadXml(gResponse)
            ' GetElementsByTagName matches the name at any depth and in document order, so the
            ' response element need not sit directly under the root.
            Dim CompanyQueryRsList As XmlNodeList = doc.GetElementsByTagName("CompanyQueryRs")
            ' Only the first CompanyQueryRs becomes gResponseNode. With none, nothing is walked
            ' and the fields keep their values.
            If (CompanyQueryRsList.Count > 0) Then
                ' Stored in a global, so after this call other code that reads gResponseNode sees
                ' this company response. Within this class the method runs only after gStatusCode
                ' has tested equal to "0", so from those calls the numeric test below always lets
                ' the walk proceed.
                gResponseNode = CompanyQueryRsList.Item(0)
                ' Convert.ToInt32 throws on a non-numeric status, which is caught below. Negative
                ' codes skip the walk; zero and positive codes are walked.
                If Not Convert.ToInt32(gStatusCode) < 0 Then
                    ' The path starts with "//", so it searches the whole document from the root,
                    ' not only below gResponseNode; every CompanyRet anywhere in the response is
                    ' walked.
                    Dim CompanyRetList As XmlNodeList = gResponseNode.SelectNodes("//CompanyRet")
                    ' Each WalkCompanyRet writes into the same instance fields. With several
                    ' CompanyRet elements, the last one wins for each element it contains, and
                    ' elements it lacks keep values from an earlier one.
                    For j = 0 To CompanyRetList.Count - 1
                        Dim CompanyRet As XmlNode = CompanyRetList.Item(j)
                        ' A failure inside one CompanyRet is caught within WalkCompanyRet, so the
                        ' loop still moves on to the next CompanyRet.
                        WalkCompanyRet(CompanyRet)
                    Next j
                End If
            End If
            ' Logged as parsed even when no CompanyQueryRs or CompanyRet was found, because an
            ' empty result is not treated as an error.
            glog.LogEntry(gInfo, "Company Response Parsed.", gMyName, False)
        Catch ex As Exception
            ' Nothing is raised to the caller. GetCompanyFieldsFromQB and Populate carry on after
            ' a parse failure as if parsing had succeeded, and Populate still writes whatever the
            ' fields hold.
            glog.LogEntry(gError, "Error Parsing Company Table." & ex.Message, gMyName, False)
            NewError(Company.TableNameQB, "WalkCompanyQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Copies one CompanyRet into the public fields. Each value is taken only when its element
    ''' exists; only SubscribedServices and AccountantCopy are assigned on every complete run.
    ''' </summary>
    Private Sub WalkCompanyRet(ByVal CompanyRet As XmlNode)
        ' Every path here starts with "./", so each lookup is relative to this CompanyRet. The
        ' caller's "//CompanyRet" search, by contrast, covers the whole document.
        Try
            ' A Nothing node leaves every field untouched.
            If (CompanyRet Is Nothing) Then Exit Sub
            ' Unlike every other element, this one has no null check. If IsSampleCompany is
            ' missing, the exception is caught at the end of the method and every field after this
            ' line keeps its previous value.
            IsSampleCompany = CompanyRet.SelectSingleNode("./IsSampleCompany").InnerText
            ' SelectSingleNode returns the first matching child, so a CompanyRet with two
            ' CompanyName elements contributes only the first. The lookup runs twice, once to test
            ' and once to read.
            If CompanyRet.SelectSingleNode("./CompanyName") IsNot Nothing Then
                CompanyName = CompanyRet.SelectSingleNode("./CompanyName").InnerText
                ' gCompanyName is taken from the raw text before FilterField runs, so the global
                ' and the CompanyName field can differ.
                gCompanyName = CompanyName
            End If
            ' Runs whether or not the element was present. When it is absent, FilterField is
            ' applied to whatever CompanyName already held.
            CompanyName = FilterField(CompanyName)
            ' LegalCompanyName skips FilterField, so it is stored exactly as received while
            ' CompanyName is filtered.
            If CompanyRet.SelectSingleNode("./LegalCompanyName") IsNot Nothing Then LegalCompanyName = CompanyRet.SelectSingleNode("./LegalCompanyName").InnerText
            ' Each address group is read only when its parent element exists. Missing sub-elements
            ' then keep their previous values.
            Dim Address As XmlNode = CompanyRet.SelectSingleNode("./Address")
            ' Example: an Address holding only Addr1 and City replaces those two fields and leaves
            ' Address_Addr2 to Address_Addr5, State, PostalCode, Country and Note as they were.
            If Address IsNot Nothing Then
                If CompanyRet.SelectSingleNode("./Address/Addr1") IsNot Nothing Then Address_Addr1 = CompanyRet.SelectSingleNode("./Address/Addr1").InnerText
                If CompanyRet.SelectSingleNode("./Address/Addr2") IsNot Nothing Then Address_Addr2 = CompanyRet.SelectSingleNode("./Address/Addr2").InnerText
                If CompanyRet.SelectSingleNode("./Address/Addr3") IsNot Nothing Then Address_Addr3 = CompanyRet.SelectSingleNode("./Address/Addr3").InnerText
                If CompanyRet.SelectSingleNode("./Address/Addr4") IsNot Nothing Then Address_Addr4 = CompanyRet.SelectSingleNode("./Address/Addr4").InnerText
                If CompanyRet.SelectSingleNode("./Address/Addr5") IsNot Nothing Then Address_Addr5 = CompanyRet.SelectSingleNode("./Address/Addr5").InnerText
                If CompanyRet.SelectSingleNode("./Address/City") IsNot Nothing Then Address_City = CompanyRet.SelectSingleNode("./Address/City").InnerText
                If CompanyRet.SelectSingleNode("./Address/State") IsNot Nothing Then Address_State = CompanyRet.SelectSingleNode("./Address/State").InnerText
                If CompanyRet.SelectSingleNode("./Address/PostalCode") IsNot Nothing Then Address_PostalCode = CompanyRet.SelectSingleNode("./Address/PostalCode").InnerText
                If CompanyRet.SelectSingleNode("./Address/Country") IsNot Nothing Then Address_Country = CompanyRet.SelectSingleNode("./Address/Country").InnerText
                ' Only the Note fields pass through FilterField; address lines, city and the rest
                ' are stored as received.
                If CompanyRet.SelectSingleNode("./Address/Note") IsNot Nothing Then
                    Address_Note = CompanyRet.SelectSingleNode("./Address/Note").InnerText
                    ' FilterField runs only when the Note element exists, so a note kept from an
                    ' earlier walk is not filtered a second time.
                    Address_Note = FilterField(Address_Note)
                End If
            End If
            Dim AddressBlock As XmlNode = CompanyRet.SelectSingleNode("./AddressBlock")
            If AddressBlock IsNot Nothing Then
                Dim tAddressBlock_Addr1 As String = ""
                Dim tAddressBlock_Addr2 As String = ""
                Dim tAddressBlock_Addr3 As String = ""
                Dim tAddressBlock_Addr4 As String = ""
                Dim tAddressBlock_Addr5 As String = ""
                If CompanyRet.SelectSingleNode("./AddressBlock/Addr1") IsNot Nothing Then tAddressBlock_Addr1 = CompanyRet.SelectSingleNode("./AddressBlock/Addr1").InnerText
                If CompanyRet.SelectSingleNode("./AddressBlock/Addr2") IsNot Nothing Then tAddressBlock_Addr2 = CompanyRet.SelectSingleNode("./AddressBlock/Addr2").InnerText
                If CompanyRet.SelectSingleNode("./AddressBlock/Addr3") IsNot Nothing Then tAddressBlock_Addr3 = CompanyRet.SelectSingleNode("./AddressBlock/Addr3").InnerText
                If CompanyRet.SelectSingleNode("./AddressBlock/Addr4") IsNot Nothing Then tAddressBlock_Addr4 = CompanyRet.SelectSingleNode("./AddressBlock/Addr4").InnerText
                If CompanyRet.SelectSingleNode("./AddressBlock/Addr5") IsNot Nothing Then tAddressBlock_Addr5 = CompanyRet.SelectSingleNode("./AddressBlock/Addr5").InnerText
            End If
            ' Read by the same rules as Address: the group needs its parent element, and each
            ' child is copied only when present.
            Dim LegalAddress As XmlNode = CompanyRet.SelectSingleNode("./LegalAddress")
            If LegalAddress IsNot Nothing Then
                If CompanyRet.SelectSingleNode("./LegalAddress/Addr1") IsNot Nothing Then LegalAddress_Addr1 = CompanyRet.SelectSingleNode("./LegalAddress/Addr1").InnerText
                If CompanyRet.SelectSingleNode("./LegalAddress/Addr2") IsNot Nothing Then LegalAddress_Addr2 = CompanyRet.SelectSingleNode("./LegalAddress/Addr2").InnerText
                If CompanyRet.SelectSingleNode("./LegalAddress/Addr3") IsNot Nothing Then LegalAddress_Addr3 = CompanyRet.SelectSingleNode("./LegalAddress/Addr3").InnerText
                If CompanyRet.SelectSingleNode("./LegalAddress/Addr4") IsNot Nothing Then LegalAddress_Addr4 = CompanyRet.SelectSingleNode("./LegalAddress/Addr4").InnerText
                If CompanyRet.SelectSingleNode("./LegalAddress/Addr5") IsNot Nothing Then LegalAddress_Addr5 = CompanyRet.SelectSingleNode("./LegalAddress/Addr5").InnerText
                If CompanyRet.SelectSingleNode("./LegalAddress/City") IsNot Nothing Then LegalAddress_City = CompanyRet.SelectSingleNode("./LegalAddress/City").InnerText
                If CompanyRet.SelectSingleNode("./LegalAddress/State") IsNot Nothing Then LegalAddress_State = CompanyRet.SelectSingleNode("./LegalAddress/State").InnerText
                If CompanyRet.SelectSingleNode("./LegalAddress/PostalCode") IsNot Nothing Then LegalAddress_PostalCode = CompanyRet.SelectSingleNode("./LegalAddress/PostalCode").InnerText
                If CompanyRet.SelectSingleNode("./LegalAddress/Country") IsNot Nothing Then LegalAddress_Country = CompanyRet.SelectSingleNode("./LegalAddress/Country").InnerText
                If CompanyRet.SelectSingleNode("./LegalAddress/Note") IsNot Nothing Then
                    LegalAddress_Note = CompanyRet.SelectSingleNode("./LegalAddress/Note").InnerText
                    LegalAddress_Note = FilterField(LegalAddress_Note)
                End If
            End If
            ' Stored in the AddressCust_ fields, which the writers insert under columns of the
            ' same names.
            Dim CompanyAddressForCustomer As XmlNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer")
            If CompanyAddressForCustomer IsNot Nothing Then
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr1") IsNot Nothing Then AddressCust_Addr1 = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr1").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr2") IsNot Nothing Then AddressCust_Addr2 = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr2").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr3") IsNot Nothing Then AddressCust_Addr3 = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr3").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr4") IsNot Nothing Then AddressCust_Addr4 = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr4").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr5") IsNot Nothing Then AddressCust_Addr5 = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr5").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/City") IsNot Nothing Then AddressCust_City = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/City").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/State") IsNot Nothing Then AddressCust_State = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/State").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/PostalCode") IsNot Nothing Then AddressCust_PostalCode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/PostalCode").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Country") IsNot Nothing Then AddressCust_Country = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Country").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Note") IsNot Nothing Then
                    AddressCust_Note = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Note").InnerText
                    AddressCust_Note = FilterField(AddressCust_Note)
                End If
            End If
            ' Stored in the AddressBlockCust_ fields, which hold five lines only, with no city,
            ' state or note.
            Dim CompanyAddressBlockForCustomer As XmlNode = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer")
            If CompanyAddressBlockForCustomer IsNot Nothing Then
                If CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr1") IsNot Nothing Then AddressBlockCust_Addr1 = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr1").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr2") IsNot Nothing Then AddressBlockCust_Addr2 = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr2").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr3") IsNot Nothing Then AddressBlockCust_Addr3 = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr3").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr4") IsNot Nothing Then AddressBlockCust_Addr4 = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr4").InnerText
                If CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr5") IsNot Nothing Then AddressBlockCust_Addr5 = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr5").InnerText
            End If
            If CompanyRet.SelectSingleNode("./Phone") IsNot Nothing Then Phone = CompanyRet.SelectSingleNode("./Phone").InnerText
            If CompanyRet.SelectSingleNode("./Fax") IsNot Nothing Then Fax = CompanyRet.SelectSingleNode("./Fax").InnerText
            If CompanyRet.SelectSingleNode("./Email") IsNot Nothing Then Email = CompanyRet.SelectSingleNode("./Email").InnerText
            If CompanyRet.SelectSingleNode("./CompanyWebSite") IsNot Nothing Then CompanyWebSite = CompanyRet.SelectSingleNode("./CompanyWebSite").InnerText
            If CompanyRet.SelectSingleNode("./FirstMonthFiscalYear") IsNot Nothing Then FirstMonthFiscalYear = CompanyRet.SelectSingleNode("./FirstMonthFiscalYear").InnerText
            If CompanyRet.SelectSingleNode("./FirstMonthIncomeTaxYear") IsNot Nothing Then FirstMonthIncomeTaxYear = CompanyRet.SelectSingleNode("./FirstMonthIncomeTaxYear").InnerText
            If CompanyRet.SelectSingleNode("./CompanyType") IsNot Nothing Then CompanyType = CompanyRet.SelectSingleNode("./CompanyType").InnerText
            ' EIN and SSN are stored as received text, with no format check, and are inserted like
            ' any other string column.
            If CompanyRet.SelectSingleNode("./EIN") IsNot Nothing Then EIN = CompanyRet.SelectSingleNode("./EIN").InnerText
            If CompanyRet.SelectSingleNode("./SSN") IsNot Nothing Then SSN = CompanyRet.SelectSingleNode("./SSN").InnerText
            If CompanyRet.SelectSingleNode("./TaxForm") IsNot Nothing Then TaxForm = CompanyRet.SelectSingleNode("./TaxForm").InnerText

            ' The only field cleared before reading, so the services text reflects just this
            ' response. Every other field keeps its earlier value when its element is absent.
            SubscribedServices = ""
            ' These locals hold one service at a time and are overwritten on each pass. Only the
            ' concatenated SubscribedServices text survives the loop.
            Dim sName As String = ""
            Dim sDomain As String = ""
            Dim sServiceStatus As String = ""
            Dim SubscribedServices_Cnt As Integer = 0
            ' An absent SubscribedServices element gives an empty list, so the loop does not run
            ' and the text stays "".
            Dim SubscribedServiceList As XmlNodeList = CompanyRet.SelectNodes("./SubscribedServices/Service")
            If SubscribedServiceList IsNot Nothing Then
                For i = 0 To SubscribedServiceList.Count - 1
                    Dim SubscribedService As XmlNode = SubscribedServiceList.Item(i)
                    ' Name, Domain and ServiceStatus are read without null checks. A service
                    ' missing any of them throws, ends the loop with the services read so far, and
                    ' skips the AccountantCopy assignment below.
                    sName = SubscribedService.SelectSingleNode("./Name").InnerText
                    sDomain = SubscribedService.SelectSingleNode("./Domain").InnerText
                    sServiceStatus = SubscribedService.SelectSingleNode("./ServiceStatus").InnerText
                    SubscribedServices_Cnt = i + 1
                    ' Example: two services give "1- Name: A. Domain: B. ServiceStatus: C.  2-
                    ' Name: D. Domain: E. ServiceStatus: F.  ". Each entry is numbered from 1 and
                    ' ends in a period and two spaces.
                    SubscribedServices = SubscribedServices & SubscribedServices_Cnt.ToString & "- Name: " & sName & ". Domain: " & sDomain & ". ServiceStatus: " & sServiceStatus & ".  "
                Next i
            End If


            Dim prefAccountantCopy As XmlNode = CompanyRet.SelectSingleNode("./AccountantCopy")
            ' The element's AccountantCopyExists value, or its own text when that child is absent,
            ' decides the flag. Only a "false" value yields "False"; a missing element also yields
            ' "False".
            If prefAccountantCopy IsNot Nothing Then
                Dim prefAccountantCopyExists As XmlNode = prefAccountantCopy.SelectSingleNode("./AccountantCopyExists")
                ' Example: an AccountantCopyExists child holding "false" gives "False". An
                ' AccountantCopy element with text " FALSE " and no such child also gives "False"
                ' after Trim. An empty element gives "True", since "" is not "false". Without the
                ' child, InnerText joins the text of all descendants.
                Dim sAccountantCopy As String = If(prefAccountantCopyExists IsNot Nothing, prefAccountantCopyExists.InnerText, prefAccountantCopy.InnerText)
                If String.Equals(sAccountantCopy.Trim(), "false", StringComparison.OrdinalIgnoreCase) Then
                    AccountantCopy = "False"
                Else
                    AccountantCopy = "True"
                End If
            Else
                ' A CompanyRet with no AccountantCopy element still assigns "False", so after a
                ' complete walk this field is never empty.
                AccountantCopy = "False"
            End If


        Catch er As Exception

            ' The caller cannot tell the walk stopped. The fields then hold new values up to the
            ' failing element and old values after it.
            glog.LogEntry(gError, er.Message, gMyName, False)
            ' NewError files the message under "WalkCompanyRet", while the log line holds only the
            ' bare exception message, with no table or method name.
            NewError(Company.TableNameQB, "WalkCompanyRet", er.Message, "", Nothing)
        End Try
    End Sub
End Class
