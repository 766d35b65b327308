''' <summary>
''' One to-do note, optionally about a customer, employee, lead or vendor.
''' </summary>
Public Class ToDo

    ''' <summary>
    ''' Every field holds text, even the flags and the date. IsActive and IsDone go through
    ''' QBFormatBoolean, and ReminderDate through QBFormatDate, only when the XML is built, so each
    ''' field keeps whatever text the table held.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' EditSequence is used only by the modify path. It is checked with ListID in
    ''' CheckBeforeSend_ModRq and written right after it in BuildXml_ModRq.
    ''' </summary>
    Public EditSequence As String = ""
    Public Notes As String = ""
    Public Type As String = ""
    Public Priority As String = ""
    ''' <summary>
    ''' IsActive is written only by BuildXml_ModRq. The add request never carries it.
    ''' </summary>
    Public IsActive As String = ""
    Public IsDone As String = ""
    Public ReminderDate As String = ""
    Public ReminderTime As String = ""
    ''' <summary>
    ''' Each reference has a ListID and FullName pair. The builders write the Ref aggregate when
    ''' either half is set, always with ListID before FullName.
    ''' </summary>
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public EmployeeRef_ListID As String = ""
    Public EmployeeRef_FullName As String = ""
    Public LeadRef_ListID As String = ""
    Public LeadRef_FullName As String = ""
    Public VendorRef_ListID As String = ""
    Public VendorRef_FullName As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row of the table. DBNull becomes "", which the XML builders treat as not set. A
    ''' missing column throws: the error is logged and the fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' dr is typed Object, so each dr(...) lookup is resolved at run time and the value is
            ' converted to String when assigned. For example, a boolean column holding True lands
            ' in the field as "True".
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set right after the key, so an error on a later column is logged against this
            ' record.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("Type")) Then Type = "" Else Type = dr("Type")
            If IsDBNull(dr("Priority")) Then Priority = "" Else Priority = dr("Priority")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("IsDone")) Then IsDone = "" Else IsDone = dr("IsDone")
            If IsDBNull(dr("ReminderDate")) Then ReminderDate = "" Else ReminderDate = dr("ReminderDate")
            If IsDBNull(dr("ReminderTime")) Then ReminderTime = "" Else ReminderTime = dr("ReminderTime")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("EmployeeRef_ListID")) Then EmployeeRef_ListID = "" Else EmployeeRef_ListID = dr("EmployeeRef_ListID")
            If IsDBNull(dr("EmployeeRef_FullName")) Then EmployeeRef_FullName = "" Else EmployeeRef_FullName = dr("EmployeeRef_FullName")
            If IsDBNull(dr("LeadRef_ListID")) Then LeadRef_ListID = "" Else LeadRef_ListID = dr("LeadRef_ListID")
            If IsDBNull(dr("LeadRef_FullName")) Then LeadRef_FullName = "" Else LeadRef_FullName = dr("LeadRef_FullName")
            If IsDBNull(dr("VendorRef_ListID")) Then VendorRef_ListID = "" Else VendorRef_ListID = dr("VendorRef_ListID")
            If IsDBNull(dr("VendorRef_FullName")) Then VendorRef_FullName = "" Else VendorRef_FullName = dr("VendorRef_FullName")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Stored in lowercase, so "Add" becomes "add" for the Operation checks.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' Both the log line and NewError use gIDKEYUpdating. After the ListID column has been
            ' read, that is this record's key. If reading ListID itself threw, it is whatever
            ' value was set before.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ToDo: " & gIDKEYUpdating, gMyName, False)
            NewError("ToDo", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the to-do can be added: it needs its note text.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim msg As String = ""
            ' Only Notes is required. The reference pairs, Type, Priority and the reminder fields
            ' are optional and are not checked here.
            If Notes = "" Then msg &= "To add a ToDo record, you need to enter Notes."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ToDo: " & gIDKEYUpdating, gMyName, False)
            NewError("ToDo", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' The exception text is returned instead of "", so a caller that tests for "" treats
            ' the check as failed.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs the ListID and the current EditSequence; both messages can be returned together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim msg As String = ""
            If ListID = "" Then msg &= "To update a ToDo record, you have to provide a valid ListID."
            If EditSequence = "" Then msg &= "To update a ToDo record, you have to provide a valid EditSequence."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. ToDo: " & gIDKEYUpdating, gMyName, False)
            NewError("ToDo", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the body of the add request into the shared gXmlBuilder,
    ''' inside the aggregate BuildXmlTableHeaderAddRq opened, in qbXML schema order; empty fields are left
    ''' out. Returns "" on success, else the exception message (the request is then not sent).
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' Each element is appended to gXmlBuilder in the order written here. Reordering
                ' these lines changes the order of the elements in the request.
                If Notes <> "" Then .CreateElement("Notes", Notes)
                If Type <> "" Then .CreateElement("Type", Type)
                If Priority <> "" Then .CreateElement("Priority", Priority)
                ' The aggregate is written if either half is set. With only FullName "Main
                ' Office", the output is a CustomerRef holding just a FullName element. With
                ' neither set, no CustomerRef is written at all.
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    ' Each OpenAggregateOnly must be closed by the EndAggregate with the same name
                    ' before the next reference opens. Otherwise the later references would nest
                    ' inside this one.
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If EmployeeRef_ListID <> "" Or EmployeeRef_FullName <> "" Then
                    .OpenAggregateOnly("EmployeeRef", "", "", "")
                    If EmployeeRef_ListID <> "" Then .CreateElement("ListID", EmployeeRef_ListID)
                    If EmployeeRef_FullName <> "" Then .CreateElement("FullName", EmployeeRef_FullName)
                    .EndAggregate("EmployeeRef")
                End If
                If LeadRef_ListID <> "" Or LeadRef_FullName <> "" Then
                    .OpenAggregateOnly("LeadRef", "", "", "")
                    If LeadRef_ListID <> "" Then .CreateElement("ListID", LeadRef_ListID)
                    If LeadRef_FullName <> "" Then .CreateElement("FullName", LeadRef_FullName)
                    .EndAggregate("LeadRef")
                End If
                If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorRef", "", "", "")
                    If VendorRef_ListID <> "" Then .CreateElement("ListID", VendorRef_ListID)
                    If VendorRef_FullName <> "" Then .CreateElement("FullName", VendorRef_FullName)
                    .EndAggregate("VendorRef")
                End If
                ' The value is written as QBFormatBoolean returns it, not as the text stored in
                ' IsDone.
                If IsDone <> "" Then .CreateElement("IsDone", .QBFormatBoolean(IsDone))
                ' QBFormatDate is called twice: once to test the result and once to write it. When
                ' it gives "", the ReminderDate element is left out instead of being sent empty.
                If ReminderDate <> "" AndAlso .QBFormatDate(ReminderDate) <> "" Then .CreateElement("ReminderDate", .QBFormatDate(ReminderDate))
                ' ReminderTime is written exactly as stored, with no formatting helper.
                If ReminderTime <> "" Then .CreateElement("ReminderTime", ReminderTime)
            End With
            ' "" means the body was appended. If an exception is thrown partway, the elements
            ' already appended stay in gXmlBuilder.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ToDo: " & gIDKEYUpdating, gMyName, False)
            NewError("ToDo", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same rules as BuildXml_AddRq. The key and EditSequence come first and name the record being
    ''' modified; fields left empty keep their value in QuickBooks.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' The Ifs still guard the key and EditSequence. If CheckBeforeSend_ModRq was
                ' skipped and either is empty, that element is simply left out.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' IsActive sits between Notes and Type. This is the only element the modify body
                ' has that the add body lacks.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If Type <> "" Then .CreateElement("Type", Type)
                If Priority <> "" Then .CreateElement("Priority", Priority)
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If EmployeeRef_ListID <> "" Or EmployeeRef_FullName <> "" Then
                    .OpenAggregateOnly("EmployeeRef", "", "", "")
                    If EmployeeRef_ListID <> "" Then .CreateElement("ListID", EmployeeRef_ListID)
                    If EmployeeRef_FullName <> "" Then .CreateElement("FullName", EmployeeRef_FullName)
                    .EndAggregate("EmployeeRef")
                End If
                If LeadRef_ListID <> "" Or LeadRef_FullName <> "" Then
                    .OpenAggregateOnly("LeadRef", "", "", "")
                    If LeadRef_ListID <> "" Then .CreateElement("ListID", LeadRef_ListID)
                    If LeadRef_FullName <> "" Then .CreateElement("FullName", LeadRef_FullName)
                    .EndAggregate("LeadRef")
                End If
                If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorRef", "", "", "")
                    If VendorRef_ListID <> "" Then .CreateElement("ListID", VendorRef_ListID)
                    If VendorRef_FullName <> "" Then .CreateElement("FullName", VendorRef_FullName)
                    .EndAggregate("VendorRef")
                End If
                ' From here to the end, the order and rules match BuildXml_AddRq: the date is
                ' skipped when QBFormatDate gives "", and the time is written raw.
                If IsDone <> "" Then .CreateElement("IsDone", .QBFormatBoolean(IsDone))
                If ReminderDate <> "" AndAlso .QBFormatDate(ReminderDate) <> "" Then .CreateElement("ReminderDate", .QBFormatDate(ReminderDate))
                If ReminderTime <> "" Then .CreateElement("ReminderTime", ReminderTime)
            End With
            ' As in BuildXml_AddRq, "" means success and any other text is the exception message.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ToDo: " & gIDKEYUpdating, gMyName, False)
            NewError("ToDo", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

End Class
