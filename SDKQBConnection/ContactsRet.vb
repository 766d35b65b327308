''' <summary>
''' Holds one contact and its additional contacts, filled either by a constructor or from a database
''' row, and writes itself as XML through the shared gXmlBuilder for add and modify requests.
''' CheckBeforeSend_ModRq builds a message for the fields a modify request needs. BuildXml_ModRq
''' writes nothing when those same fields are missing, so the check is the only place the gap is
''' reported. Both builders sort additionalContactList by SeqNum and write up to five entries inside
''' the open aggregate. Each method catches its own exceptions, logs them and reports them through
''' NewError.
''' </summary>
Public Class ContactsRet
    Public Const TableNameQB As String = "ContactsRet"
    Public Const TableNameDB As String = "contactsret"

#Region "Field Lists"

#End Region


#Region "Properties"
    ''' <summary>
    ''' additionalContactList starts empty and is filled from outside this class. The builders
    ''' replace the field with a sorted copy, so a reference to the old list does not see the new
    ''' order.
    ''' </summary>
    Public ListID As String = "", TimeCreated As String = "", TimeModified As String = "", EditSequence As String = "", additionalContactList As New List(Of AdditionalContact), Contact As String = "", Salutation As String = "", FirstName As String = "", MiddleName As String = "", LastName As String = "", JobTitle As String = "", PARENT_IDKEY As String = "", SeqNum As Integer = -1
#End Region


#Region "Methods"

    ''' <summary>
    ''' Leaves every field at its declared default, which SetDataFromDB then overwrites.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' FirstName and PARENT_IDKEY are the only required arguments. _SeqNum arrives as text: empty
    ''' keeps -1 and "4" gives 4. Non-numeric text makes the implicit conversion throw out of the
    ''' constructor, because it has no Try.
    ''' </summary>
    Public Sub New(ByVal _FirstName As String, ByVal _PARENT_IDKEY As String, Optional ByVal _ListID As String = "", Optional ByVal _TimeCreated As String = "", Optional ByVal _TimeModified As String = "", Optional ByVal _EditSequence As String = "", Optional ByVal _Contact As String = "", Optional ByVal _Salutation As String = "", Optional ByVal _MiddleName As String = "", Optional ByVal _LastName As String = "", Optional ByVal _JobTitle As String = "", Optional ByVal _SeqNum As String = "")
        ListID = _ListID
        TimeCreated = _TimeCreated
        TimeModified = _TimeModified
        EditSequence = _EditSequence
        Contact = _Contact
        Salutation = _Salutation
        FirstName = _FirstName
        MiddleName = _MiddleName
        LastName = _LastName
        JobTitle = _JobTitle
        PARENT_IDKEY = _PARENT_IDKEY
        If _SeqNum <> "" Then
            SeqNum = _SeqNum
        End If
    End Sub

    ''' <summary>
    ''' Maps each DBNull column to an empty string, or to -1 for SeqNum. additionalContactList is
    ''' not touched, so any additional contacts already in it stay.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If
            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If
            If IsDBNull(dr("Contact")) Then
                Contact = ""
            Else
                Contact = dr("Contact")
            End If
            If IsDBNull(dr("Salutation")) Then
                Salutation = ""
            Else
                Salutation = dr("Salutation")
            End If
            If IsDBNull(dr("FirstName")) Then
                FirstName = ""
            Else
                FirstName = dr("FirstName")
            End If
            If IsDBNull(dr("MiddleName")) Then
                MiddleName = ""
            Else
                MiddleName = dr("MiddleName")
            End If
            If IsDBNull(dr("LastName")) Then
                LastName = ""
            Else
                LastName = dr("LastName")
            End If
            If IsDBNull(dr("JobTitle")) Then
                JobTitle = ""
            Else
                JobTitle = dr("JobTitle")
            End If
            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            If IsDBNull(dr("SeqNum")) Then
                SeqNum = -1
            Else
                ' Parsed from the column's value. A value Integer.Parse rejects ends the method in
                ' the Catch after all other fields are set.
                SeqNum = Integer.Parse(dr("SeqNum"))
            End If


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. ContactsRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one sentence for each missing field without clearing BeforeSend first. An unchanged
    ''' BeforeSend means ListID, EditSequence and FirstName are all present, the same three fields
    ''' whose absence makes BuildXml_ModRq write nothing. For example, missing ListID and FirstName
    ''' appends two sentences.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            If ListID = "" Then
                BeforeSend = BeforeSend & "To update a ContactsRet, you need to enter the ListID."
            End If
            If EditSequence = "" Then
                BeforeSend = BeforeSend & "To update a ContactsRet, you need to enter the EditSequence."
            End If
            If FirstName = "" Then
                BeforeSend = BeforeSend & "To update a ContactsRet, you need to enter the FirstName."
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ".Method : CheckBeforeSend_ModRq. ContactsRet", gMyName, False)
            ' The exception message is appended as well, so a failure here also leaves BeforeSend
            ' longer than it was.
            BeforeSend = BeforeSend & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Without FirstName nothing is written, not even the Contacts aggregate. FirstName is the only
    ''' element written unconditionally, and the other name parts are written only when non-empty,
    ''' in the order below.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            If FirstName = "" Then Exit Sub
            With gXmlBuilder
                .OpenAggregateOnly("Contacts", "", "", "")
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                ' Sorting runs before the count check, so entries with the default SeqNum of -1
                ' come ahead of numbered ones.
                SortAdditionalContactRetBySeqNum()
                ' Up to five additional contacts are written. With six or more, none are written
                ' and the count is reported, but the aggregate is still closed below, so the XML
                ' opened here stays balanced.
                If additionalContactList.Count < 6 Then
                    For Each _AdditionalContact In additionalContactList
                        _AdditionalContact.BuildXml_AddRq()
                    Next
                Else
                    NewError("BuildXml_ModRq", "BuildXml_ModRq", "ContactsRet only supports 5 AdditionalContact. Youa re linking: " + additionalContactList.Count.ToString)
                    glog.LogEntry(gError, "ContactsRet only supports 5 AdditionalContact. Youa re linking: " + additionalContactList.Count.ToString + ". Method: BuildXml_AddRq. ContactsRet", gMyName, False)
                End If
                .EndAggregate("Contacts")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_AddRq. ContactsRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_AddRq", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns before opening any element if ListID, EditSequence or FirstName is empty, so a
    ''' partial ContactsMod aggregate is never started.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            If ListID = "" Or EditSequence = "" Or FirstName = "" Then Exit Sub
            With gXmlBuilder
                .OpenAggregateOnly("ContactsMod", "", "", "")
                ' ListID and EditSequence go first, ahead of the name elements, in the order this
                ' aggregate writes them.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                SortAdditionalContactRetBySeqNum()
                ' Same five-entry limit as BuildXml_AddRq. Each entry writes its own XML through
                ' its BuildXml_AddRq while ContactsMod is open.
                If additionalContactList.Count < 6 Then
                    For Each _AdditionalContact In additionalContactList
                        _AdditionalContact.BuildXml_AddRq()
                    Next
                Else
                    NewError("BuildXml_ModRq", "BuildXml_ModRq", "ContactsRet only supports 5 AdditionalContact. Youa re linking: " + additionalContactList.Count.ToString)
                    glog.LogEntry(gError, "ContactsRet only supports 5 AdditionalContact. Youa re linking: " + additionalContactList.Count.ToString + ". Method: BuildXml_AddRq. ContactsRet", gMyName, False)
                End If
                ' Closed on both branches above, matching the open at the start of the With block.
                .EndAggregate("ContactsMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. ContactsRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' OrderBy is a stable sort, so entries with equal SeqNum keep their original order. The sorted
    ''' result replaces the field instead of reordering the existing list in place.
    ''' </summary>
    Private Sub SortAdditionalContactRetBySeqNum()
        Try
            additionalContactList = additionalContactList.OrderBy(Function(AdditionalContact) AdditionalContact.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SortAdditionalContactRetBySeqNum. Customer", gMyName, False)
            NewError("Customer", "SortAdditionalContactRetBySeqNum", ex.Message)
        End Try
    End Sub

#End Region
End Class
