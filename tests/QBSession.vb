''' <summary>
''' Opens a session on the QuickBooks stand-in behind the licence check (which always refuses) and sets the
''' module's session globals as QBConnection.Connect does once the check has passed.
''' </summary>
Public Module QBSession

    Public Sub Open(companyFile As String)
        gmyRqPro = New QBXMLRP2Lib.RequestProcessor2
        gmyRqPro.OpenConnection2("", gAppName, QBXMLRP2Lib.QBXMLRPConnectionType.localQBD)
        gTicket = gmyRqPro.BeginSession(companyFile, QBXMLRP2Lib.QBFileMode.qbFileOpenDoNotCare)
        gCompanyPath = gmyRqPro.GetCurrentCompanyFileName(gTicket)
        gConnected = True
        Dim SuppXmlVersions As String() = gmyRqPro(gTicket)
        gQBXmlVersion = SuppXmlVersions.Last
        gQBVersion = gmyRqPro.MajorVersion
    End Sub

    ''' <summary>Ends the session with the project's own CloseConnection; the stand-in writes the company file.</summary>
    Public Sub Close()
        Call New QBConnection().CloseConnection()
    End Sub

    ''' <summary>A company file of the stand-in in the temp folder, holding the given records.</summary>
    Public Function NewCompanyFile(companyName As String, ParamArray records As XElement()) As String
        Dim companyFile As String = Path.Combine(Path.GetTempPath(), "sdkqb-company-" & Guid.NewGuid().ToString("N") & ".qbw")
        Call New XElement("QBCompanyFile", New XElement("CompanyRet", New XElement("IsSampleCompany", "false"),
                                                        New XElement("CompanyName", companyName)), records).Save(companyFile)
        Return companyFile
    End Function

    ''' <summary>A stored customer as QuickBooks returns it.</summary>
    Public Function CustomerRet(listID As String, name As String, ParamArray more As XElement()) As XElement
        Return New XElement("CustomerRet", New XElement("ListID", listID), New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"),
            New XElement("TimeModified", "2024-01-02T10:00:00+00:00"), New XElement("EditSequence", "1704189600"),
            New XElement("Name", name), New XElement("FullName", name), New XElement("IsActive", "true"), New XElement("Sublevel", "0"), more)
    End Function

End Module
