' The QuickBooks stand-in's store, the library's module globals and the config file are shared
' by the whole process, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests that save the config (or other files under the app's data folder) point the module's
''' appDataPath at a temporary folder, so a real user's ConfigFile.xml is left alone.
''' </summary>
Public MustInherit Class TempAppDataTests
    Implements IDisposable

    Protected ReadOnly savedAppDataPath As String = appDataPath
    Private ReadOnly savedConfig As Config = gConfig
    Protected ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "sdkqbtests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
        appDataPath = folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        appDataPath = savedAppDataPath
        gConfig = savedConfig
        Directory.Delete(folder, True)
    End Sub
End Class

''' <summary>The local MySQL/MariaDB server the database tests use (MYSQL_HOST, MYSQL_PORT, MYSQL_USER, MYSQL_PASSWORD).</summary>
Public Module MySqlServer

    Public Function Setting(name As String, defaultValue As String) As String
        Return If(Environment.GetEnvironmentVariable(name), defaultValue)
    End Function

    ''' <summary>The form Database.ConnectionString gives for MySQL, with the port.</summary>
    Public Function ServerConnectionString(Optional password As String = Nothing) As String
        Return "Data Source=" & Setting("MYSQL_HOST", "127.0.0.1") & ";Port=" & Setting("MYSQL_PORT", "3306") &
            ";user Id=" & Setting("MYSQL_USER", "sdkqb") & ";Pwd=" & If(password, Setting("MYSQL_PASSWORD", "sdkqb_pw"))
    End Function

    Public Sub Execute(sql As String, database As String)
        Using connection As New MySql.Data.MySqlClient.MySqlConnection(ServerConnectionString() & If(database = "", "", ";database=" & database))
            connection.Open()
            Call New MySql.Data.MySqlClient.MySqlCommand(sql, connection).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Makes the database with the library's tables (QcDatabase) and saves it as a Database entry of the config.</summary>
    Public Function NewDatabase(database As String) As Config
        Execute("DROP DATABASE IF EXISTS " & database, "")
        Call New SDKDatabase.QcDatabase().CreateDatabase("", database, Enumerations.DatabaseType.MySQL, ServerConnectionString())
        Dim config As New Config
        config.databases.Add(database)
        With config.databases.ItemExists(database)
            .DbName = database
            .DbType = Enumerations.DatabaseType.MySQL
            .DbServer = Setting("MYSQL_HOST", "127.0.0.1")
            .DbPort = Setting("MYSQL_PORT", "3306")
            .DbUser = Setting("MYSQL_USER", "sdkqb")
            .DbPassword = Setting("MYSQL_PASSWORD", "sdkqb_pw")
        End With
        config.Save()
        Return config
    End Function
End Module
