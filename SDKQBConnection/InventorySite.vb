''' <summary>
''' One inventory site. Every field is text and "" means not set, so the builders leave empty
''' fields out. The SiteAddressBlock fields are returned by QuickBooks only.
''' </summary>
Public Class InventorySite

    ''' <summary>
    ''' The record key. SetDataFromDB copies it into gIDKEYUpdating, CheckBeforeSend_ModRq requires
    ''' it, and only BuildXml_ModRq writes it, as the first element.
    ''' </summary>
    Public ListID As String = ""
    ''' <summary>
    ''' TimeCreated and TimeModified are loaded from the row, but neither builder writes them.
    ''' </summary>
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Required together with ListID for a modify, and written second in BuildXml_ModRq. QuickBooks
    ''' compares it with the record's current EditSequence to detect a change made since the record
    ''' was read.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' Kept as text and converted by QBFormatBoolean when written.
    ''' </summary>
    Public IsActive As String = ""
    Public ParentSiteRef_ListID As String = ""
    Public ParentSiteRef_FullName As String = ""
    ''' <summary>
    ''' Loaded from the row but written by neither builder.
    ''' </summary>
    Public IsDefaultSite As String = ""
    Public SiteDesc As String = ""
    Public Contact As String = ""
    Public Phone As String = ""
    Public Fax As String = ""
    Public Email As String = ""
    Public SiteAddress_Addr1 As String = ""
    Public SiteAddress_Addr2 As String = ""
    Public SiteAddress_Addr3 As String = ""
    Public SiteAddress_Addr4 As String = ""
    Public SiteAddress_Addr5 As String = ""
    Public SiteAddress_City As String = ""
    Public SiteAddress_State As String = ""
    Public SiteAddress_PostalCode As String = ""
    Public SiteAddress_Country As String = ""
    Public SiteAddressBlock_Addr1 As String = ""
    Public SiteAddressBlock_Addr2 As String = ""
    Public SiteAddressBlock_Addr3 As String = ""
    Public SiteAddressBlock_Addr4 As String = ""
    Public SiteAddressBlock_Addr5 As String = ""
    ''' <summary>
    ''' Loaded from the row but written by neither builder.
    ''' </summary>
    Public UserData As String = ""
    ''' <summary>
    ''' Holds the lowercased operation text. No method in this class reads it, so choosing between
    ''' add and modify is left to the caller.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row into the fields by column name, turning each null into "". Each column must
    ''' exist: the first read that throws ends the copy, and the fields after it keep their previous
    ''' values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set straight after the key so that a failure below is logged against this record.
            gIDKEYUpdating = ListID
            ' Non-null values become String through Visual Basic's implicit conversion on
            ' assignment, so a date or number column arrives as its text form.
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("ParentSiteRef_ListID")) Then ParentSiteRef_ListID = "" Else ParentSiteRef_ListID = dr("ParentSiteRef_ListID")
            If IsDBNull(dr("ParentSiteRef_FullName")) Then ParentSiteRef_FullName = "" Else ParentSiteRef_FullName = dr("ParentSiteRef_FullName")
            If IsDBNull(dr("IsDefaultSite")) Then IsDefaultSite = "" Else IsDefaultSite = dr("IsDefaultSite")
            If IsDBNull(dr("SiteDesc")) Then SiteDesc = "" Else SiteDesc = dr("SiteDesc")
            If IsDBNull(dr("Contact")) Then Contact = "" Else Contact = dr("Contact")
            If IsDBNull(dr("Phone")) Then Phone = "" Else Phone = dr("Phone")
            If IsDBNull(dr("Fax")) Then Fax = "" Else Fax = dr("Fax")
            If IsDBNull(dr("Email")) Then Email = "" Else Email = dr("Email")
            If IsDBNull(dr("SiteAddress_Addr1")) Then SiteAddress_Addr1 = "" Else SiteAddress_Addr1 = dr("SiteAddress_Addr1")
            If IsDBNull(dr("SiteAddress_Addr2")) Then SiteAddress_Addr2 = "" Else SiteAddress_Addr2 = dr("SiteAddress_Addr2")
            If IsDBNull(dr("SiteAddress_Addr3")) Then SiteAddress_Addr3 = "" Else SiteAddress_Addr3 = dr("SiteAddress_Addr3")
            If IsDBNull(dr("SiteAddress_Addr4")) Then SiteAddress_Addr4 = "" Else SiteAddress_Addr4 = dr("SiteAddress_Addr4")
            If IsDBNull(dr("SiteAddress_Addr5")) Then SiteAddress_Addr5 = "" Else SiteAddress_Addr5 = dr("SiteAddress_Addr5")
            If IsDBNull(dr("SiteAddress_City")) Then SiteAddress_City = "" Else SiteAddress_City = dr("SiteAddress_City")
            If IsDBNull(dr("SiteAddress_State")) Then SiteAddress_State = "" Else SiteAddress_State = dr("SiteAddress_State")
            If IsDBNull(dr("SiteAddress_PostalCode")) Then SiteAddress_PostalCode = "" Else SiteAddress_PostalCode = dr("SiteAddress_PostalCode")
            If IsDBNull(dr("SiteAddress_Country")) Then SiteAddress_Country = "" Else SiteAddress_Country = dr("SiteAddress_Country")
            If IsDBNull(dr("SiteAddressBlock_Addr1")) Then SiteAddressBlock_Addr1 = "" Else SiteAddressBlock_Addr1 = dr("SiteAddressBlock_Addr1")
            If IsDBNull(dr("SiteAddressBlock_Addr2")) Then SiteAddressBlock_Addr2 = "" Else SiteAddressBlock_Addr2 = dr("SiteAddressBlock_Addr2")
            If IsDBNull(dr("SiteAddressBlock_Addr3")) Then SiteAddressBlock_Addr3 = "" Else SiteAddressBlock_Addr3 = dr("SiteAddressBlock_Addr3")
            If IsDBNull(dr("SiteAddressBlock_Addr4")) Then SiteAddressBlock_Addr4 = "" Else SiteAddressBlock_Addr4 = dr("SiteAddressBlock_Addr4")
            If IsDBNull(dr("SiteAddressBlock_Addr5")) Then SiteAddressBlock_Addr5 = "" Else SiteAddressBlock_Addr5 = dr("SiteAddressBlock_Addr5")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lowercased so that "Add" and "add" select the same operation.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' If the ListID read succeeded, gIDKEYUpdating names this site. If that first read
            ' threw, it still holds the key of the record processed before.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. InventorySite: " & gIDKEYUpdating, gMyName, False)
            NewError("InventorySite", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent, else the failed rules run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            ' Each failed rule is appended to ret. With a single rule, the result is either "" or
            ' that one sentence.
            Dim ret As String = ""
            ' Name is the only field an add needs. For example, a row with Name "" and a ListID
            ' set still fails, because ListID is not checked here.
            If Name = "" Then ret &= "To add an InventorySite record, you need to enter a name."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. InventorySite: " & gIDKEYUpdating, gMyName, False)
            NewError("InventorySite", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text keeps the result non-empty, so a check that crashed
            ' still stops the send, just as a failed rule does.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when both keys are present. The two rules are independent: a row missing both
    ''' gets both sentences joined with no separator, and exception text on failure as in the add
    ''' check.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ret As String = ""
            If ListID = "" Then ret &= "To update an InventorySite record, you have to provide a valid ListID."
            If EditSequence = "" Then ret &= "To update an InventorySite record, you have to provide a valid EditSequence."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. InventorySite: " & gIDKEYUpdating, gMyName, False)
            NewError("InventorySite", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the add body into the shared gXmlBuilder in qbXML order
    ''' and returns "" on success or the exception text. Only fields that are set are written.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Writes only the fields inside the add request. Unlike ExpenseLineRet, which opens its
        ' own element, this leaves it to the caller to open the enclosing aggregates before this
        ' call and close them after.
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                ' ParentSiteRef is written only when one of its parts is set. With both set,
                ' ListID precedes FullName.
                If ParentSiteRef_ListID <> "" Or ParentSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentSiteRef")
                    If ParentSiteRef_ListID <> "" Then .CreateElement("ListID", ParentSiteRef_ListID)
                    If ParentSiteRef_FullName <> "" Then .CreateElement("FullName", ParentSiteRef_FullName)
                    .EndAggregate("ParentSiteRef")
                End If
                ' These simple elements are written one by one in schema order, so a new field
                ' must go at its qbXML position, not simply at the end.
                If SiteDesc <> "" Then .CreateElement("SiteDesc", SiteDesc)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                ' The SiteAddress aggregate opens if any of its nine parts is set, and then writes
                ' only those parts. For example, a row with only SiteAddress_City set gives a
                ' SiteAddress holding a City element alone.
                If SiteAddress_Addr1 <> "" Or SiteAddress_Addr2 <> "" Or SiteAddress_Addr3 <> "" Or SiteAddress_Addr4 <> "" Or SiteAddress_Addr5 <> "" _
                        Or SiteAddress_City <> "" Or SiteAddress_State <> "" Or SiteAddress_PostalCode <> "" Or SiteAddress_Country <> "" Then
                    .OpenAggregateOnly("SiteAddress")
                    If SiteAddress_Addr1 <> "" Then .CreateElement("Addr1", SiteAddress_Addr1)
                    If SiteAddress_Addr2 <> "" Then .CreateElement("Addr2", SiteAddress_Addr2)
                    If SiteAddress_Addr3 <> "" Then .CreateElement("Addr3", SiteAddress_Addr3)
                    If SiteAddress_Addr4 <> "" Then .CreateElement("Addr4", SiteAddress_Addr4)
                    If SiteAddress_Addr5 <> "" Then .CreateElement("Addr5", SiteAddress_Addr5)
                    If SiteAddress_City <> "" Then .CreateElement("City", SiteAddress_City)
                    If SiteAddress_State <> "" Then .CreateElement("State", SiteAddress_State)
                    If SiteAddress_PostalCode <> "" Then .CreateElement("PostalCode", SiteAddress_PostalCode)
                    If SiteAddress_Country <> "" Then .CreateElement("Country", SiteAddress_Country)
                    .EndAggregate("SiteAddress")
                End If
            End With
            ' An empty string means success. The Catch returns the exception text, so callers test
            ' the result against "".
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. InventorySite: " & gIDKEYUpdating, gMyName, False)
            NewError("InventorySite", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_ModRq first. The key and EditSequence come first; an empty field leaves
    ''' that part of the stored record unchanged. Returns "" on success or the exception text.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' Writes the modify body in the same order as BuildXml_AddRq, with the two keys in front.
        ' Like the add builder, it leaves the enclosing aggregates to the caller.
        Try
            With gXmlBuilder
                ' Written only when set. CheckBeforeSend_ModRq is what ensures both keys are
                ' present, so run it first.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                ' Because "" means not set, a field cannot be blanked through this builder: an
                ' empty Name or Phone is simply left out.
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ParentSiteRef_ListID <> "" Or ParentSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentSiteRef")
                    If ParentSiteRef_ListID <> "" Then .CreateElement("ListID", ParentSiteRef_ListID)
                    If ParentSiteRef_FullName <> "" Then .CreateElement("FullName", ParentSiteRef_FullName)
                    .EndAggregate("ParentSiteRef")
                End If
                If SiteDesc <> "" Then .CreateElement("SiteDesc", SiteDesc)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If SiteAddress_Addr1 <> "" Or SiteAddress_Addr2 <> "" Or SiteAddress_Addr3 <> "" Or SiteAddress_Addr4 <> "" Or SiteAddress_Addr5 <> "" _
                        Or SiteAddress_City <> "" Or SiteAddress_State <> "" Or SiteAddress_PostalCode <> "" Or SiteAddress_Country <> "" Then
                    .OpenAggregateOnly("SiteAddress")
                    If SiteAddress_Addr1 <> "" Then .CreateElement("Addr1", SiteAddress_Addr1)
                    If SiteAddress_Addr2 <> "" Then .CreateElement("Addr2", SiteAddress_Addr2)
                    If SiteAddress_Addr3 <> "" Then .CreateElement("Addr3", SiteAddress_Addr3)
                    If SiteAddress_Addr4 <> "" Then .CreateElement("Addr4", SiteAddress_Addr4)
                    If SiteAddress_Addr5 <> "" Then .CreateElement("Addr5", SiteAddress_Addr5)
                    If SiteAddress_City <> "" Then .CreateElement("City", SiteAddress_City)
                    If SiteAddress_State <> "" Then .CreateElement("State", SiteAddress_State)
                    If SiteAddress_PostalCode <> "" Then .CreateElement("PostalCode", SiteAddress_PostalCode)
                    If SiteAddress_Country <> "" Then .CreateElement("Country", SiteAddress_Country)
                    .EndAggregate("SiteAddress")
                End If
            End With
            ' Returns "" on success, so the caller can treat any other text as the reason the
            ' build failed.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. InventorySite: " & gIDKEYUpdating, gMyName, False)
            NewError("InventorySite", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' Logged under gIDKEYUpdating, which SetDataFromDB sets to this site's ListID when it
            ' loads the row, and then returned as the result.
            Return ex.Message
        End Try
    End Function

End Class
