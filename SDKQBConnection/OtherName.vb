''' <summary>
''' One name of the Other Names list (neither customer, vendor nor employee).
''' </summary>
Public Class OtherName

    ''' <summary>
    ''' Key of the record. SetDataFromDB copies it into gIDKEYUpdating before it reads any other
    ''' column. CheckBeforeSend_ModRq rejects an update without it, and BuildXml_ModRq writes it as
    ''' the first element; BuildXml_AddRq does not write it.
    ''' </summary>
    Public ListID As String = ""
    ''' <summary>
    ''' Copied from the row like the other fields, but neither builder below writes TimeCreated or
    ''' TimeModified, so a change to them here does not reach a request.
    ''' </summary>
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Paired with ListID for updates: CheckBeforeSend_ModRq requires it and BuildXml_ModRq writes
    ''' it straight after the key. The add path does not use it.
    ''' </summary>
    Public EditSequence As String = ""
    ''' <summary>
    ''' CheckBeforeSend_AddRq checks only this field, so a record whose Name is "" fails the add
    ''' check with a message.
    ''' </summary>
    Public Name As String = ""
    ''' <summary>
    ''' Held as text and passed through gXmlBuilder.QBFormatBoolean before it is written, so the
    ''' value in the table need not already be in qbXML form. A value of "" leaves the element out.
    ''' </summary>
    Public IsActive As String = ""
    Public CompanyName As String = ""
    Public Salutation As String = ""
    Public FirstName As String = ""
    Public MiddleName As String = ""
    Public LastName As String = ""
    Public Suffix As String = ""
    ''' <summary>
    ''' The ten OtherNameAddress_ fields form one group. If any of them is non-empty, the builders
    ''' open a single OtherNameAddress aggregate and write only the non-empty parts inside it, in
    ''' the order Addr1 to Addr5, City, State, PostalCode, Country, Note.
    ''' </summary>
    Public OtherNameAddress_Addr1 As String = ""
    Public OtherNameAddress_Addr2 As String = ""
    Public OtherNameAddress_Addr3 As String = ""
    Public OtherNameAddress_Addr4 As String = ""
    Public OtherNameAddress_Addr5 As String = ""
    Public OtherNameAddress_City As String = ""
    Public OtherNameAddress_State As String = ""
    Public OtherNameAddress_PostalCode As String = ""
    Public OtherNameAddress_Country As String = ""
    Public OtherNameAddress_Note As String = ""
    ''' <summary>
    ''' Phone through Notes are written as plain elements with their text unchanged. Each is written
    ''' only when non-empty, in the order declared here.
    ''' </summary>
    Public Phone As String = ""
    Public Mobile As String = ""
    Public Pager As String = ""
    Public AltPhone As String = ""
    Public Fax As String = ""
    Public Email As String = ""
    Public Contact As String = ""
    Public AltContact As String = ""
    Public AccountNumber As String = ""
    Public Notes As String = ""
    ''' <summary>
    ''' Written by BuildXml_AddRq only. BuildXml_ModRq has no ExternalGUID line, so a value set here
    ''' does not reach an update request.
    ''' </summary>
    Public ExternalGUID As String = ""
    ''' <summary>
    ''' Filled from the row but written by neither builder.
    ''' </summary>
    Public UserData As String = ""
    ''' <summary>
    ''' Holds the row's Operation in lowercase, or "" when the column is DBNull. Nothing in this
    ''' class reads it.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row of the table. DBNull becomes "", which the XML builders treat as not set. A
    ''' missing column throws: the error is logged and the fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' dr is declared Object, so each dr("...") is a late-bound lookup by column name, and each
        ' value is converted to String on assignment; a numeric column holding 12 becomes "12".
        ' Every column from ListID to Operation must exist in the row, because the first missing
        ' name throws and ends the copy.
        Try
            ' The ListID column is read before gIDKEYUpdating is set. If this column is missing or
            ' fails to convert, the error is logged against the key left there by whichever record
            ' was handled before.
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set right after the key, so an error on a later column is logged against this
            ' record.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("CompanyName")) Then CompanyName = "" Else CompanyName = dr("CompanyName")
            If IsDBNull(dr("Salutation")) Then Salutation = "" Else Salutation = dr("Salutation")
            If IsDBNull(dr("FirstName")) Then FirstName = "" Else FirstName = dr("FirstName")
            If IsDBNull(dr("MiddleName")) Then MiddleName = "" Else MiddleName = dr("MiddleName")
            If IsDBNull(dr("LastName")) Then LastName = "" Else LastName = dr("LastName")
            If IsDBNull(dr("Suffix")) Then Suffix = "" Else Suffix = dr("Suffix")
            ' The address columns are read one by one. A row with only some of them non-null still
            ' yields an OtherNameAddress aggregate in the builders, holding just those parts.
            If IsDBNull(dr("OtherNameAddress_Addr1")) Then OtherNameAddress_Addr1 = "" Else OtherNameAddress_Addr1 = dr("OtherNameAddress_Addr1")
            If IsDBNull(dr("OtherNameAddress_Addr2")) Then OtherNameAddress_Addr2 = "" Else OtherNameAddress_Addr2 = dr("OtherNameAddress_Addr2")
            If IsDBNull(dr("OtherNameAddress_Addr3")) Then OtherNameAddress_Addr3 = "" Else OtherNameAddress_Addr3 = dr("OtherNameAddress_Addr3")
            If IsDBNull(dr("OtherNameAddress_Addr4")) Then OtherNameAddress_Addr4 = "" Else OtherNameAddress_Addr4 = dr("OtherNameAddress_Addr4")
            If IsDBNull(dr("OtherNameAddress_Addr5")) Then OtherNameAddress_Addr5 = "" Else OtherNameAddress_Addr5 = dr("OtherNameAddress_Addr5")
            If IsDBNull(dr("OtherNameAddress_City")) Then OtherNameAddress_City = "" Else OtherNameAddress_City = dr("OtherNameAddress_City")
            If IsDBNull(dr("OtherNameAddress_State")) Then OtherNameAddress_State = "" Else OtherNameAddress_State = dr("OtherNameAddress_State")
            If IsDBNull(dr("OtherNameAddress_PostalCode")) Then OtherNameAddress_PostalCode = "" Else OtherNameAddress_PostalCode = dr("OtherNameAddress_PostalCode")
            If IsDBNull(dr("OtherNameAddress_Country")) Then OtherNameAddress_Country = "" Else OtherNameAddress_Country = dr("OtherNameAddress_Country")
            If IsDBNull(dr("OtherNameAddress_Note")) Then OtherNameAddress_Note = "" Else OtherNameAddress_Note = dr("OtherNameAddress_Note")
            If IsDBNull(dr("Phone")) Then Phone = "" Else Phone = dr("Phone")
            If IsDBNull(dr("Mobile")) Then Mobile = "" Else Mobile = dr("Mobile")
            If IsDBNull(dr("Pager")) Then Pager = "" Else Pager = dr("Pager")
            If IsDBNull(dr("AltPhone")) Then AltPhone = "" Else AltPhone = dr("AltPhone")
            If IsDBNull(dr("Fax")) Then Fax = "" Else Fax = dr("Fax")
            If IsDBNull(dr("Email")) Then Email = "" Else Email = dr("Email")
            If IsDBNull(dr("Contact")) Then Contact = "" Else Contact = dr("Contact")
            If IsDBNull(dr("AltContact")) Then AltContact = "" Else AltContact = dr("AltContact")
            If IsDBNull(dr("AccountNumber")) Then AccountNumber = "" Else AccountNumber = dr("AccountNumber")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Stored in lowercase, so "Add" becomes "add" for the Operation checks.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' The logged message carries gIDKEYUpdating, which names this record only once the
            ' ListID column has been read.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. OtherName: " & gIDKEYUpdating, gMyName, False)
            ' NewError records the same failure under the class and method name. The Sub then
            ' returns normally, so a caller cannot tell from the call alone that the copy stopped
            ' part way.
            NewError("OtherName", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record can be added: it needs a name.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        ' Collects the failed rules into one string, and "" means the add check passed. The Catch
        ' returns the exception text, which is non-empty, so a failure inside the check also reads
        ' as a failed check.
        Try
            Dim msg As String = ""
            ' Only Name is checked. A name of spaces such as " " is not "" and so passes.
            If Name = "" Then msg &= "To add an OtherName record, you need to enter a name."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. OtherName: " & gIDKEYUpdating, gMyName, False)
            NewError("OtherName", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs the ListID and the current EditSequence; both messages can be returned together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        ' Checks the two rules independently and appends each failing message with no separator.
        ' With ListID and EditSequence both "", the result is the two sentences run together as
        ' "...valid ListID.To update...".
        Try
            Dim msg As String = ""
            If ListID = "" Then msg &= "To update an OtherName record, you have to provide a valid ListID."
            If EditSequence = "" Then msg &= "To update an OtherName record, you have to provide a valid EditSequence."
            Return msg
        Catch ex As Exception
            ' Same logging as the other methods. Returning ex.Message makes the check fail rather
            ' than pass.
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. OtherName: " & gIDKEYUpdating, gMyName, False)
            NewError("OtherName", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the body of the add request into the shared gXmlBuilder,
    ''' inside the aggregate BuildXmlTableHeaderAddRq opened, in qbXML schema order; empty fields are left
    ''' out. Returns "" on success, else the exception message (the request is then not sent).
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Every element is appended to the shared gXmlBuilder in the order of these calls, so the
        ' order of the If lines is the element order in the request. Moving a line changes the XML
        ' and can break qbXML schema order.
        Try
            With gXmlBuilder
                ' Each field test is <> "", so a field holding only spaces is still written.
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If CompanyName <> "" Then .CreateElement("CompanyName", CompanyName)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If Suffix <> "" Then .CreateElement("Suffix", Suffix)
                ' Worked case: with only OtherNameAddress_City = "Springfield" set, the condition
                ' is true, so OtherNameAddress is opened, only City is written inside it, and the
                ' aggregate is closed. With all ten fields "", no OtherNameAddress element appears
                ' at all.
                If OtherNameAddress_Addr1 <> "" Or OtherNameAddress_Addr2 <> "" _
                        Or OtherNameAddress_Addr3 <> "" Or OtherNameAddress_Addr4 <> "" _
                        Or OtherNameAddress_Addr5 <> "" Or OtherNameAddress_City <> "" _
                        Or OtherNameAddress_State <> "" Or OtherNameAddress_PostalCode <> "" _
                        Or OtherNameAddress_Country <> "" Or OtherNameAddress_Note <> "" Then
                    ' The condition above means at least one of the ten lines inside writes an
                    ' element, so this aggregate is never empty.
                    .OpenAggregateOnly("OtherNameAddress", "", "", "")
                    If OtherNameAddress_Addr1 <> "" Then .CreateElement("Addr1", OtherNameAddress_Addr1)
                    If OtherNameAddress_Addr2 <> "" Then .CreateElement("Addr2", OtherNameAddress_Addr2)
                    If OtherNameAddress_Addr3 <> "" Then .CreateElement("Addr3", OtherNameAddress_Addr3)
                    If OtherNameAddress_Addr4 <> "" Then .CreateElement("Addr4", OtherNameAddress_Addr4)
                    If OtherNameAddress_Addr5 <> "" Then .CreateElement("Addr5", OtherNameAddress_Addr5)
                    If OtherNameAddress_City <> "" Then .CreateElement("City", OtherNameAddress_City)
                    If OtherNameAddress_State <> "" Then .CreateElement("State", OtherNameAddress_State)
                    If OtherNameAddress_PostalCode <> "" Then .CreateElement("PostalCode", OtherNameAddress_PostalCode)
                    If OtherNameAddress_Country <> "" Then .CreateElement("Country", OtherNameAddress_Country)
                    If OtherNameAddress_Note <> "" Then .CreateElement("Note", OtherNameAddress_Note)
                    ' Closes the aggregate opened above by the same name. Each OpenAggregateOnly
                    ' in this method has exactly one matching EndAggregate.
                    .EndAggregate("OtherNameAddress")
                End If
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If Mobile <> "" Then .CreateElement("Mobile", Mobile)
                If Pager <> "" Then .CreateElement("Pager", Pager)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If AltContact <> "" Then .CreateElement("AltContact", AltContact)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' ExternalGUID ends the add body. There is no line here for UserData, Operation,
                ' TimeCreated or TimeModified.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
            End With
            ' "" tells the caller only that the body was written without an exception. No request
            ' is sent by this method.
            Return ""
        Catch ex As Exception
            ' Any exception is logged with the key, recorded by NewError and returned as text.
            ' Elements appended before the failure stay in gXmlBuilder.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. OtherName: " & gIDKEYUpdating, gMyName, False)
            NewError("OtherName", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same rules as BuildXml_AddRq. The key and EditSequence come first and name the record being
    ''' modified; fields left empty keep their value in QuickBooks.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' Uses the same shared gXmlBuilder and the same field pattern as BuildXml_AddRq. It writes
        ' the two key elements first and writes no ExternalGUID.
        Try
            With gXmlBuilder
                ' Guarded by <> "" like every other field, so an empty ListID or EditSequence
                ' would simply be left out here. CheckBeforeSend_ModRq is what rejects a record
                ' that lacks them.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If CompanyName <> "" Then .CreateElement("CompanyName", CompanyName)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If Suffix <> "" Then .CreateElement("Suffix", Suffix)
                ' Same address rule as the add body: any one non-empty part writes the
                ' OtherNameAddress aggregate, holding just the parts that are set.
                If OtherNameAddress_Addr1 <> "" Or OtherNameAddress_Addr2 <> "" _
                        Or OtherNameAddress_Addr3 <> "" Or OtherNameAddress_Addr4 <> "" _
                        Or OtherNameAddress_Addr5 <> "" Or OtherNameAddress_City <> "" _
                        Or OtherNameAddress_State <> "" Or OtherNameAddress_PostalCode <> "" _
                        Or OtherNameAddress_Country <> "" Or OtherNameAddress_Note <> "" Then
                    .OpenAggregateOnly("OtherNameAddress", "", "", "")
                    If OtherNameAddress_Addr1 <> "" Then .CreateElement("Addr1", OtherNameAddress_Addr1)
                    If OtherNameAddress_Addr2 <> "" Then .CreateElement("Addr2", OtherNameAddress_Addr2)
                    If OtherNameAddress_Addr3 <> "" Then .CreateElement("Addr3", OtherNameAddress_Addr3)
                    If OtherNameAddress_Addr4 <> "" Then .CreateElement("Addr4", OtherNameAddress_Addr4)
                    If OtherNameAddress_Addr5 <> "" Then .CreateElement("Addr5", OtherNameAddress_Addr5)
                    If OtherNameAddress_City <> "" Then .CreateElement("City", OtherNameAddress_City)
                    If OtherNameAddress_State <> "" Then .CreateElement("State", OtherNameAddress_State)
                    If OtherNameAddress_PostalCode <> "" Then .CreateElement("PostalCode", OtherNameAddress_PostalCode)
                    If OtherNameAddress_Country <> "" Then .CreateElement("Country", OtherNameAddress_Country)
                    If OtherNameAddress_Note <> "" Then .CreateElement("Note", OtherNameAddress_Note)
                    .EndAggregate("OtherNameAddress")
                End If
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If Mobile <> "" Then .CreateElement("Mobile", Mobile)
                If Pager <> "" Then .CreateElement("Pager", Pager)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If AltContact <> "" Then .CreateElement("AltContact", AltContact)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                ' Notes is the last element of the update body.
                If Notes <> "" Then .CreateElement("Notes", Notes)
            End With
            ' As in BuildXml_AddRq, "" means only that no exception occurred while writing.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. OtherName: " & gIDKEYUpdating, gMyName, False)
            NewError("OtherName", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

End Class
