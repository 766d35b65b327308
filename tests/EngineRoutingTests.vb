''' <summary>
''' A MySQL database entry of the config, saved and loaded back, is opened through the MySQL client
''' by OpenDatabaseConnection (the local MariaDB).
''' </summary>
Public Class EngineRoutingTests

    <Fact>
    Public Sub MySqlEntryFromTheConfigOpensAMySqlConnection()
        ' Each connection value comes from Setting with a fallback; the password is kept in a
        ' variable so the exact value written can be compared after the config round trip.
        Dim password As String = Setting("MYSQL_PASSWORD", "sdkqb_pw")
        Dim configFile As String = Path.GetTempFileName()
        ' The config starts with an empty Databases element, so the file holds only the entry this
        ' test saves.
        File.WriteAllText(configFile, "<ConfigFile><Databases /></ConfigFile>")
        Dim saved As New Databases
        saved.Add("EngineRouting")
        With saved.ItemExists("EngineRouting")
            .DbType = Enumerations.DatabaseType.MySQL
            .DbServer = Setting("MYSQL_HOST", "127.0.0.1")
            .DbPort = Setting("MYSQL_PORT", "3306")
            .DbUser = Setting("MYSQL_USER", "sdkqb")
            .DbPassword = password
            .DbName = "information_schema"
        End With
        saved.Save(configFile)

        ' The saved file stores the engine as its numeric code, 1 for MySQL, and Load must map
        ' that code back for the connection to go through the MySQL client.
        Assert.Contains("<DbType>1</DbType>", File.ReadAllText(configFile))
        Dim loaded As New Databases
        loaded.Load(configFile)
        File.Delete(configFile)
        ' The loaded entry, not the one built above, becomes the module-wide schema that
        ' OpenDatabaseConnection reads, so the routing depends on what survived the file.
        Module_SDKCore.gDatabaseSchema = loaded.ItemExists("EngineRouting")

        Assert.Equal(password, Module_SDKCore.gDatabaseSchema.DbPassword)
        Assert.True(Module_SDKCore.OpenDatabaseConnection(), Module_SDKCore.gStatusMessage)
        ' An open oConnMySQL shows that the MySQL branch was taken.
        Assert.Equal(ConnectionState.Open, Module_SDKCore.oConnMySQL.State)
        Module_SDKCore.CloseDatabaseConnectionModule()
        Assert.Equal(ConnectionState.Closed, Module_SDKCore.oConnMySQL.State)
    End Sub

End Class
