' A plain stand-in for the QLM licence library (QLM.LicenseValidator and the QlmLicenseLib types), which can't be
' had here. It holds only the members QBConnection calls and always refuses: no key is valid, activation never
' succeeds, no network is reached, no evaluation days are left. No key, setting or date passes it.

Namespace QlmLicenseLib

    Public Enum ELicenseBinding
        ComputerName = 0
    End Enum

    Public Interface ILicenseInfo
        ReadOnly Property ComputerKey As String
    End Interface

    Public Class LicenseInfo
        Implements ILicenseInfo

        Public ReadOnly Property ComputerKey As String Implements ILicenseInfo.ComputerKey
            Get
                Return ""
            End Get
        End Property
    End Class

    Public Class QlmLicense

        ''' <summary>Never reaches a licence server: the result stays empty.</summary>
        Public Sub ActivateLicense(webServiceUrl As String, licenseKey As String, computerID As String, computerName As String,
                                   productVersion As String, userCompany As String, ByRef response As String)
            response = ""
        End Sub

        Public Function ParseResults(response As String, ByRef info As ILicenseInfo, ByRef errorMessage As String) As Boolean
            errorMessage = "The licence could not be activated."
            Return False
        End Function

        Public Sub StoreKeys(licenseKey As String, computerKey As String)
        End Sub

    End Class

End Namespace

Namespace QLM

    Public Class LicenseValidator

        Public ReadOnly Property QlmLicenseObject As New QlmLicenseLib.QlmLicense

        Public ReadOnly Property WrongProductVersion As Boolean = False

        Public ReadOnly Property EvaluationExpired As Boolean = False

        Public ReadOnly Property EvaluationRemainingDays As Integer = 0

        Public Function ValidateLicense(licenseKey As String, computerKey As String, computerID As String,
                                        ByRef binding As QlmLicenseLib.ELicenseBinding, ByRef isNetwork As Boolean,
                                        ByRef licenseFile As String) As Boolean
            isNetwork = False
            Return False
        End Function

        Public Function ValidateLicenseAtStartup(computerID As String, needsActivation As Boolean, ByRef licenseFile As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
