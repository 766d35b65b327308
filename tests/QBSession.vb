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

End Module
