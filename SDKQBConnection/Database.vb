Imports System.Data.SqlClient
Imports System.IO
Imports Enumerations

''' <summary>
''' Database methods
''' </summary>
Public Class Database

    ''' <summary>
    ''' Key used by the Databases collection to find, replace and deduplicate entries.
    ''' Databases.Load drops any entry whose Name is empty.
    ''' </summary>
    Public Name As String = ""
    ''' <summary>
    ''' Database or file name to connect to
    ''' </summary>
    Public DbName As String = ""
    ''' <summary>
    ''' Databases copies this to and from the config file, but none of the connection strings built
    ''' here read it.
    ''' </summary>
    Public NameAccessDB As String = ""
    Public DbServer As String = ""
    Public DbFormat As String = ""
    Public DbUser As String = ""
    Public DbPassword As String = ""
    Public DbPort As String = ""
    ''' <summary>
    ''' Picks one of the two SQL Server formats in ConnectionString and ConnectionStringForDisplay.
    ''' Other database types ignore it.
    ''' </summary>
    Public IntegratedSecurity As Boolean = False
    ''' <summary>
    ''' Placed in SERVICE_NAME of the Oracle descriptor.
    ''' </summary>
    Public OracleSID As String = ""
    ''' <summary>
    ''' Number of seconds written as Connection Timeout in the Azure string, and no other format
    ''' uses it. Databases saves it with CStr and reads it back with CDec.
    ''' </summary>
    Public DBTimeout As Decimal = 30

    Public IsNew As Boolean = False
    ''' <summary>
    ''' When this string is non-empty it wins over every field: ConnectionString returns it
    ''' unchanged, GetDbPath parses it and ConnectionStringForDisplay masks it. The
    ''' Set...ConnectionString methods fill it, and Databases saves it in shifted form.
    ''' </summary>
    Public OverwriteConnectionString As String = ""
    ''' <summary>
    ''' Databases saves and reloads this flag, but the override above applies whenever its string is
    ''' non-empty, whatever this flag holds.
    ''' </summary>
    Public Overwrite As Boolean = False

    ''' <summary>
    ''' DB Version to use - (for version check)
    ''' </summary>
    Public SDKDBVer As Long = 5
    ''' <summary>
    ''' Selects the branch in ConnectionString and ConnectionStringForDisplay. It is persisted as
    ''' its integer value.
    ''' </summary>
    Public DbType As DatabaseType


    ''' <summary>
    ''' Maps each of the five enum values to a readable label. Any other value returns Nothing.
    ''' </summary>
    Public Function GetDBTypeNumber(ByVal v As DatabaseType) As String
        Select Case v
            Case DatabaseType.Access
                Return "Access"
            Case DatabaseType.MySQL
                Return "MySQL"
            Case DatabaseType.Oracle
                Return "Oracle"
            Case DatabaseType.SQLServer
                Return "SQL Server"
            Case DatabaseType.Azure
                Return "Azure"

        End Select
        Return Nothing
    End Function

    Public Function GetDbPath() As String
        Dim result As String = ""

        ' An override takes priority, and its DATABASE= value is used when it can be cut out.
        If Len(OverwriteConnectionString) > 0 Then
            ' The search runs on an upper-cased copy, so the key matches in any letter case. InStr
            ' is 1-based and returns 0 when the key is absent, which If treats as False.
            Dim i = InStr(UCase(OverwriteConnectionString), "DATABASE=")
            If i Then
                ' i + 9 skips the nine characters of "DATABASE=". Example: in "Data
                ' Source=s;Database=abc;" i is 15, the value starts at 24, j is 27, and the length
                ' 27 - 15 - 9 = 3 gives "abc".
                Dim j = InStr(i + 9, OverwriteConnectionString, ";")
                ' With no semicolon after the value, j is 0 and the method falls back to DbName,
                ' so the key is only found when a ";" terminates its value.
                If j Then
                    Return Mid(OverwriteConnectionString, i + 9, j - i - 9)
                End If
            End If
            'Data Source=...;database=path
            'Nothing found
        End If

        ' Reached when there is no override, or the override has no terminated DATABASE= key.
        Return DbName
    End Function

    Public Function ConnectionString() As String

        Dim result As String = ""

        ' The override is returned verbatim, so fields changed after a Set call have no effect
        ' while it is non-empty.
        If Len(OverwriteConnectionString) > 0 Then
            Return OverwriteConnectionString
        End If
        Select Case DbType
            ' For Access, DbName is used as the data source file.
            Case DatabaseType.Access
                'JET 4.0 engine
                result = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DbName
            Case DatabaseType.MySQL
                result = "Data Source=" & DbServer & ";Port=" & DbPort & ";user Id=" & DbUser & ";Pwd=" & DbPassword
            Case DatabaseType.Oracle
                result = "Data Source=" & "(DESCRIPTION=" &
                            "(ADDRESS=(PROTOCOL=TCP)(HOST=" & DbServer & ")(PORT=" & DbPort & "))" &
                            "(CONNECT_DATA=(SERVICE_NAME=" & OracleSID & ")));" &
                            "User id=" & DbUser & ";Password=" & DbPassword & ";"
            Case DatabaseType.SQLServer
                ' SSPI leaves DbUser and DbPassword out. Initial Catalog is empty in both forms,
                ' so DbName is not sent.
                If IntegratedSecurity = True Then
                    result = "Data Source=" & DbServer & ";Initial Catalog=;Integrated Security=SSPI"
                Else

                    result = "Data Source=" & DbServer & ";Initial Catalog=;User Id=" & DbUser & ";Password=" & DbPassword
                End If
            Case DatabaseType.Azure
                ' Azure is the only format that uses DbName, DbPort and DBTimeout together.
                result = "Server=tcp:" & DbServer & "," & DbPort & ";Initial Catalog=" & DbName & ";Persist Security Info=False;" &
                    "User ID=" & DbUser & ";Password=" & DbPassword & ";" &
                    "MultipleActiveResultSets=False;Encrypt=True;TrustServerCertificate=False;Connection Timeout=" & DBTimeout.ToString & ";"
        End Select

        ' An unmatched DbType leaves result empty.
        Return result

    End Function

    Public Function ConnectionStringForDisplay() As String
        If Len(OverwriteConnectionString) > 0 Then
            ' Masks the value after any Password= or Pwd= key up to the next semicolon, ignoring
            ' case and any spaces before "=". Example: "Server=x;Pwd=abc;" becomes
            ' "Server=x;Pwd=*********;". The key is not anchored, so a CertificatePassword= value
            ' is masked too.
            Return System.Text.RegularExpressions.Regex.Replace(OverwriteConnectionString, "((?:Password|Pwd)\s*=)[^;]*", "$1*********", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End If

        ' Each branch mirrors ConnectionString with asterisks in place of the password.
        If DbType = DatabaseType.Access Then
            'JET 4.0 engine
            Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DbName

        ElseIf DbType = Enumerations.DatabaseType.MySQL Then
            ' This display form adds Database, UID and OPTION keys that the MySQL branch of
            ' ConnectionString does not build.
            Return "Data Source=" & DbServer & "; Database=" & DbName & "; UID=" & DbUser & ";Password=*********; Port=" & DbPort & "; OPTION=3;"

        ElseIf DbType = Enumerations.DatabaseType.SQLServer Then
            Dim result As String
            If IntegratedSecurity Then
                result = "Data Source=" & DbServer & ";Initial Catalog=;Integrated Security=SSPI"
            Else

                result = "Data Source=" & DbServer & ";Initial Catalog=;User Id=" & DbUser & ";Password=*********"
            End If

            Return result

        ElseIf DbType = Enumerations.DatabaseType.Azure Then

            Return "Server=tcp:" & DbServer & "," & DbPort & ";Initial Catalog=" & DbName & ";Persist Security Info=False;" &
                    "User ID=" & DbUser & ";Password=*********;" &
                    "MultipleActiveResultSets=False;Encrypt=True;TrustServerCertificate=False;Connection Timeout=" & DBTimeout.ToString & ";"

        Else
            'Oracle
            Dim bIsThin As Boolean = True
            Dim connstr = ""

            ' Any DbType not matched above, not only Oracle, is shown in this Oracle format.
            connstr = "Data Source=" & "(DESCRIPTION=" &
                               "(ADDRESS=(PROTOCOL=TCP)(HOST=" & DbServer & ")(PORT=" & DbPort.ToString & "))" &
                                "(CONNECT_DATA=(SERVICE_NAME=" & OracleSID & ")));" &
                               "User id=" & DbUser & ";Password=*********"

            Return connstr
        End If


    End Function

    ''' <summary>
    ''' Stores the parts in the fields and also freezes them into the override, so ConnectionString
    ''' ignores later field changes until the override is cleared. DbType is not set here.
    ''' </summary>
    Public Sub SetOracleConnectionString(_OracleHost As String, _OraclePort As String, _OracleSID As String, _OracleID As String, _OraclePassword As String)
        DbServer = _OracleHost
        OracleSID = _OracleSID
        DbUser = _OracleID
        DbPassword = _OraclePassword
        DbPort = _OraclePort

        OverwriteConnectionString = "Data Source=" & "(DESCRIPTION=" &
                            "(ADDRESS=(PROTOCOL=TCP)(HOST=" & _OracleHost & ")(PORT=" & _OraclePort & "))" &
                            "(CONNECT_DATA=(SERVICE_NAME=" & _OracleSID & ")));" &
                            "User id=" & _OracleID & ";Password=" & _OraclePassword & ";"
    End Sub

    ''' <summary>
    ''' Returns the override whatever database type produced it, or "" when there is none.
    ''' </summary>
    Public Function GetOracleConnectionString() As String


        If Len(OverwriteConnectionString) = 0 Then
            Return ""
        End If

        Return OverwriteConnectionString

    End Function


    ''' <summary>
    ''' CDec parses the timeout with the current culture and throws on non-numeric text after the
    ''' first five fields are already assigned. The override keeps the original text.
    ''' </summary>
    Public Sub SetAzureConnectionString(_Server As String, _Port As String, _Database As String, _User As String, _Password As String, _TimeOut As String)
        DbServer = _Server
        DbPort = _Port
        DbName = _Database
        DbUser = _User
        DbPassword = _Password
        DBTimeout = CDec(_TimeOut)
        OverwriteConnectionString = "Server=tcp:" & _Server & "," & _Port & ";Initial Catalog=" & _Database & ";Persist Security Info=False;" &
                    "User ID=" & _User & ";Password=" & _Password & ";" &
                    "MultipleActiveResultSets=False;Encrypt=True;TrustServerCertificate=False;Connection Timeout=" & _TimeOut & ";"
    End Sub

    Public Function GetAzureConnectionString() As String


        If Len(OverwriteConnectionString) > 0 Then
            Return OverwriteConnectionString
        End If

        Return ""

    End Function


    ''' <summary>
    ''' The optional credentials default to empty, which is all an integrated-security call needs.
    ''' </summary>
    Public Sub SetSQLConnectionString(_IntegratedSecurity As Boolean, _Server As String, Optional _User As String = "", Optional _Password As String = "")
        IntegratedSecurity = _IntegratedSecurity
        DbServer = _Server
        DbUser = _User
        DbPassword = _Password
        If _IntegratedSecurity Then

            OverwriteConnectionString = "Data Source=" & _Server & ";Initial Catalog=;Integrated Security=SSPI"
        Else
            OverwriteConnectionString = "Data Source=" & _Server & ";Initial Catalog=;User Id=" & _User & ";Password=" & _Password
        End If
    End Sub

    Public Function GetSQLConnectionString() As String


        If Len(OverwriteConnectionString) = 0 Then
            Return ""
        End If

        Return OverwriteConnectionString

    End Function


    ''' <summary>
    ''' Unlike the MySQL branch of ConnectionString, no Port key is written.
    ''' </summary>
    Public Sub SetMySQLConnectionString(_Server As String, _User As String, _Password As String)
        DbServer = _Server
        DbUser = _User
        DbPassword = _Password
        OverwriteConnectionString = "Data Source=" & _Server & ";user Id=" & _User & ";Pwd=" & _Password
    End Sub

    ''' <summary>
    ''' Only the override is set, and DbServer, DbUser and DbPassword keep their previous values.
    ''' ConnectionStringForDisplay masks both passwords in it through its regex.
    ''' </summary>
    Public Sub SetMySQL_SSL_ConnectionString(_Server As String, _User As String, _Password As String, _CertificateFile As String, _CertificatePassword As String)
        OverwriteConnectionString = "Data Source=" & _Server & ";user Id=" & _User & ";Pwd=" & _Password & ";CertificateFile=" & _CertificateFile & ";CertificatePassword=" & _CertificatePassword & ";SSL Mode=Required"
    End Sub

    Public Function GetMySQLConnectionString() As String


        If Len(OverwriteConnectionString) > 0 Then
            Return OverwriteConnectionString
        End If

        Return ""

    End Function

End Class
