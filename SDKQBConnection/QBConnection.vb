''' <summary>
''' Connects to a locally running QuickBooks Desktop through the QBXMLRP2 request processor, first
''' gating the connection on a license check. Connect validates the license key, opens a connection
''' and session, and then stores the request processor, session ticket, company path, qbXML version
''' and connected flag in globals. The other methods and request senders read those globals.
''' CloseConnection ends the session and resets the flag and path. GetCompany sends a company query
''' over the open session, so it depends on Connect having succeeded first. Errors are logged and
''' reported through return values or gConnectionErrorMessage.
''' </summary>
Public Class QBConnection
    ''' <summary>
    ''' One validator is reused across calls. LicenseChecked caches a successful check so that later
    ''' Connect calls skip validation.
    ''' </summary>
    Dim lv As New QLM.LicenseValidator
    Dim LicenseChecked As Boolean = False


    Public Function Get_ConnectionErrorMessage() As String
        Return gConnectionErrorMessage
    End Function


    Private Function CheckForLicense(_LicenseKey As String) As Boolean

        Try

            ' Once a check has succeeded, later calls return True without touching the validator
            ' again.
            If LicenseChecked = False Then

                Dim lRes As String = String.Empty
                Dim IsNetwork_str As String = String.Empty
                Dim IsNetwork As Boolean = False
                Dim ProductVersion As String = "5.0.00"
                Dim MyLicenseServer As String = "https://licensing.example/qlmlicenseserver/qlmservice.asmx"
                Dim MyComputer As String = System.Environment.MachineName
                Dim UserEnteredCompany As String = String.Empty
                Dim Binding As QlmLicenseLib.ELicenseBinding
                Dim LicenseFilePath As String = String.Empty
                Dim VersionValid As Boolean = False


                If lv.ValidateLicense(_LicenseKey, String.Empty, MyComputer, Binding, IsNetwork, LicenseFilePath) = False Then
                    ' Online activation is attempted only when local validation fails for a wrong
                    ' product version, an expired evaluation or a network license; any other
                    ' failure falls through to Return False.
                    If lv.WrongProductVersion Or lv.EvaluationExpired Or IsNetwork Then

                        lv.QlmLicenseObject.ActivateLicense(MyLicenseServer, _LicenseKey, MyComputer, MyComputer, ProductVersion, UserEnteredCompany, lRes)

                        Dim li As QlmLicenseLib.ILicenseInfo = New QlmLicenseLib.LicenseInfo()
                        Dim errorMessage As String = String.Empty

                        ' ParseResults reads the activation reply in lRes into li. On success, the
                        ' returned computer key is stored with the license key and the license is
                        ' validated again.
                        If lv.QlmLicenseObject.ParseResults(lRes, li, errorMessage) = True Then
                            lv.QlmLicenseObject.StoreKeys(_LicenseKey, li.ComputerKey)
                            If lv.ValidateLicenseAtStartup(System.Environment.MachineName, True, LicenseFilePath) = True Then
                                ' Zero remaining evaluation days counts as failure even after a
                                ' successful activation.
                                If lv.EvaluationRemainingDays = 0 Then
                                    LicenseChecked = False
                                    Return False
                                End If
                            End If
                            LicenseChecked = True
                            Return True
                        Else
                            LicenseChecked = False
                            Return False
                        End If
                    End If
                End If

            Else
                Return True
            End If

            Return False

        Catch ex As Exception
            ' Any exception from the licensing library is logged and reported as no license;
            ' LicenseChecked is left unchanged.
            glog.LogEntry(gError, "Error description: CheckForLicense. " & ex.Message, gMyName, False)
            Return False
        End Try

    End Function

    Public Function Connect(
                           ByVal AppName As String,
                           _LicenseKey As String,
                           Optional ByVal _CompanyPath As String = "",
                           Optional ByRef returnMsg As String = "") As Boolean
        Try

            ' A license failure returns before any QuickBooks call, and gConnectionErrorMessage is
            ' not updated in that case.
            If CheckForLicense(_LicenseKey) = False Then
                returnMsg = "License error"
                Return False
            End If

            ' Cleared here so Get_ConnectionErrorMessage reports only this attempt's error.
            gConnectionErrorMessage = ""

            gmyRqPro = New QBXMLRP2Lib.RequestProcessor2
            Dim _connectionMode As QBXMLRP2Lib.QBXMLRPConnectionType = QBXMLRP2Lib.QBXMLRPConnectionType.localQBD
            gmyRqPro.OpenConnection2("", AppName, _connectionMode)

            If _CompanyPath = "" Then
                gTicket = gmyRqPro.BeginSession("", QBXMLRP2Lib.QBFileMode.qbFileOpenDoNotCare)
            Else
                gTicket = gmyRqPro.BeginSession(_CompanyPath, QBXMLRP2Lib.QBFileMode.qbFileOpenDoNotCare)
            End If

            ' Records the file name the session reports as open, not necessarily the requested
            ' path; this matters when the request was "".
            gCompanyPath = gmyRqPro.GetCurrentCompanyFileName(gTicket)
            gConnected = True

            Dim SuppXmlVersions As String()
            SuppXmlVersions = gmyRqPro.QBXMLVersionsForSession(gTicket)
            ' Last takes the final entry of the supported list, e.g. {"12.0","13.0"} gives "13.0".
            ' An empty array makes Last throw, which lands in the handler below.
            gQBXmlVersion = SuppXmlVersions.Last

            gQBVersion = gmyRqPro.MajorVersion
            ' These run only after gConnected, gTicket and the version globals have been set.
            GetCompanyPreferences()
            GetQuickBooksSetting()
            GetDataExtDefFromQB()

            returnMsg = ""
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: Connect", gMyName, False)

            ' For this exact message text gCompanyPath keeps its current value; for every other
            ' error it is cleared.
            If ex.Message <> "A QuickBooks company data file is already open and it is different from the one requested or there are multiple company files open." Then
                gCompanyPath = ""
            End If

            gConnectionErrorMessage = ex.Message
            returnMsg = gConnectionErrorMessage
            ' Each cleanup call is wrapped separately so that a failing EndSession, for example
            ' when no session began, still lets CloseConnection run. Their errors are discarded.
            Try
                gmyRqPro.EndSession(gTicket)
            Catch
            End Try
            Try
                gmyRqPro.CloseConnection()
            Catch
            End Try
            gConnected = False
            Return False

        End Try

    End Function

    Public Function CloseConnection() As Boolean

        Try
            ' Does nothing and returns False when not connected. If EndSession throws, gConnected
            ' stays True and the error is only logged.
            If gConnected = True Then
                gmyRqPro.EndSession(gTicket)
                gmyRqPro.CloseConnection()
                gConnected = False
                gCompanyPath = ""
                Return True
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error closing connection from: " & gAppName & " : Company path: " & gCompanyPath & " : Description: " & ex.Message & ". Method: CloseConnection", gMyName, False)
        End Try

        Return False

    End Function

    Public Function IsConnected()
        Return gConnected
    End Function

    Public Function GetCompanyPath() As String
        Return gCompanyPath
    End Function

    Public Function GetCompanyName() As String
        GetCompany()
        Return gCompanyName
    End Function

    Public Sub GetCompany()

        Try
            Dim encodeXmlRq As String = ""
            Dim xmlRqBuilder As XMLBLDR = New XMLBLDR
            Dim c As New Company

            ' GetAttributes reads the reply's status. Only status code "0" (success in qbXML)
            ' leads to walking the company response; any other code clears the name.
            SendRequestToQB("Company", Enumerations.qbTableName.Company)
            GetAttributes("Company")

            If gStatusCode = "0" Then
                c.WalkCompanyQueryRs()
            Else
                gCompanyName = ""
            End If

        Catch ex As Exception

            ' The path is cleared and the error rethrown as a new Exception that carries only the
            ' message, so GetCompanyName callers receive it.
            gCompanyPath = ""
            glog.LogEntry(gError, ex.Message & ". Method: GetCompany", gMyName, False)
            Throw New Exception(ex.Message)

        End Try

    End Sub

    Private Function ValidateLicenseKey(ByRef returnMsg As String) As Boolean

        Try

        Catch ex As Exception
            returnMsg = ex.Message
            Return False
        End Try

    End Function

End Class
