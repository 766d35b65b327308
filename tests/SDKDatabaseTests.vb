Imports MySql.Data.MySqlClient
Imports SDKDatabase

''' <summary>
''' QcDatabase against the local MariaDB (MYSQL_HOST, MYSQL_PORT, MYSQL_USER, MYSQL_PASSWORD).
''' </summary>
Public Class SDKDatabaseTests

    ''' <summary>The first value a query gives; value, when given, is its @value parameter.</summary>
    Private Shared Function Scalar(sql As String, Optional database As String = "", Optional value As Object = Nothing) As Object
        ' ";database=" is appended only when a schema is named, so the same helper also runs
        ' server-wide queries such as those on information_schema. The connection is opened for
        ' each call and released by Using.
        Using connection As New MySqlConnection(ServerConnectionString() & If(database = "", "", ";database=" & database))
            connection.Open()
            Using command As New MySqlCommand(sql, connection)
                ' The @value parameter is bound only when a value is passed, so Nothing means the
                ' SQL has no parameter.
                If value IsNot Nothing Then command.Parameters.AddWithValue("@value", value)
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Sub Execute(sql As String, Optional database As String = "", Optional value As Object = Nothing)
        Using connection As New MySqlConnection(ServerConnectionString() & If(database = "", "", ";database=" & database))
            connection.Open()
            Using command As New MySqlCommand(sql, connection)
                If value IsNot Nothing Then command.Parameters.AddWithValue("@value", value)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function TableCount(database As String) As Long
        ' Counts the tables whose table_schema equals the given database, with the name passed as
        ' a parameter.
        Return CLng(Scalar("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = @value", value:=database))
    End Function

    <Fact>
    Public Sub TestMySQLConnectionCreatesAndDropsTheDatabase()
        ' Starting from "unset" shows that TestMySQLConnection clears the message to "" when it
        ' succeeds.
        Dim errorMessage As String = "unset"

        Assert.True(New QcDatabase().TestMySQLConnection("sdkdb_test_connection", ServerConnectionString(), errorMessage))

        Assert.Equal("", errorMessage)
        ' The named database no longer exists afterwards, so the check leaves nothing behind.
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM information_schema.schemata WHERE schema_name = 'sdkdb_test_connection'")))
    End Sub

    <Fact>
    Public Sub TestMySQLConnectionWithAWrongPasswordReturnsTheServerMessage()
        Dim errorMessage As String = ""

        ' ServerConnectionString("wrong_pw") builds a string with a wrong password, and the
        ' server's refusal text is expected in the message.
        Assert.False(New QcDatabase().TestMySQLConnection("sdkdb_test_password", ServerConnectionString("wrong_pw"), errorMessage))

        Assert.Contains("Access denied", errorMessage)
    End Sub

    <Fact>
    Public Sub CreateDatabaseMakesEveryTableOfTheCatalogue()
        Dim database As String = "sdkdb_test_create"
        ' Dropping first means a database left by an earlier run cannot affect the create.
        Execute("DROP DATABASE IF EXISTS " & database)

        Call New QcDatabase().CreateDatabase("", database, Enumerations.DatabaseType.MySQL, ServerConnectionString())

        ' There must be one table in the schema for each entry in QBTables' list.
        Assert.Equal(CLng(New QBTables().GetTableList.Count), TableCount(database))
        ' Booleans come back as Boolean and the wide tables take their long strings.
        Execute("INSERT INTO customer (ListID, IsActive, Notes) VALUES ('1', 1, @value)", database, New String("n"c, 3000))
        ' Reading IsActive must give a Boolean, not a number.
        Assert.IsType(Of Boolean)(Scalar("SELECT IsActive FROM customer", database))
        ' The table name check is quoted with backticks because CHECK is a reserved word in MySQL
        ' and MariaDB.
        Execute("INSERT INTO `check` (TxnID, Operation) VALUES ('2', 'add')", database)
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM `check` WHERE Operation = 'add'", database)))
        Execute("DROP DATABASE " & database)
    End Sub

    <Fact>
    Public Sub CreateDatabaseWithOverwriteReplacesAnExistingDatabase()
        Dim database As String = "sdkdb_test_recreate"
        Execute("DROP DATABASE IF EXISTS " & database)
        Execute("CREATE DATABASE " & database)
        ' The leftover table marks the old database; with overwrite set to True it must be gone,
        ' and the full catalogue must be present.
        Execute("CREATE TABLE leftover (id INT)", database)

        Call New QcDatabase().CreateDatabase("", database, Enumerations.DatabaseType.MySQL, ServerConnectionString(), True)

        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = @value AND table_name = 'leftover'", value:=database)))
        Assert.Equal(CLng(New QBTables().GetTableList.Count), TableCount(database))
        Execute("DROP DATABASE " & database)
    End Sub

    <Fact>
    Public Sub CreateTableWithOverwriteEmptiesThatTableOnly()
        Dim database As String = "sdkdb_test_table"
        Execute("DROP DATABASE IF EXISTS " & database)
        Call New QcDatabase().CreateDatabase("", database, Enumerations.DatabaseType.MySQL, ServerConnectionString())
        Execute("INSERT INTO customer (ListID) VALUES ('1')", database)
        Execute("INSERT INTO shiptoaddressret (PARENT_IDKEY) VALUES ('1')", database)

        ' As SDKQBConnection calls it, with the connection string OpenDatabaseConnection keeps.
        Call New QcDatabase().CreateTable(Enumerations.DatabaseType.MySQL, True, True, "customer", ServerConnectionString() & ";database=" & database)

        ' Customer is emptied while shiptoaddressret keeps its row, so the overwrite touches only
        ' the table named.
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM customer", database)))
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM shiptoaddressret", database)))
        Execute("DROP DATABASE " & database)
    End Sub

    <Fact>
    Public Sub CreateTableWithoutOverwriteKeepsTheRows()
        Dim database As String = "sdkdb_test_keep"
        Execute("DROP DATABASE IF EXISTS " & database)
        Call New QcDatabase().CreateDatabase("", database, Enumerations.DatabaseType.MySQL, ServerConnectionString())
        Execute("INSERT INTO customer (ListID) VALUES ('1')", database)

        ' With False as the overwrite argument, the existing table and its row are kept.
        Call New QcDatabase().CreateTable(Enumerations.DatabaseType.MySQL, False, True, "customer", ServerConnectionString() & ";database=" & database)

        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM customer", database)))
        Execute("DROP DATABASE " & database)
    End Sub

    <Fact>
    Public Sub DropMySQLDatabaseRemovesTheDatabase()
        Dim database As String = "sdkdb_test_drop"
        Execute("CREATE DATABASE IF NOT EXISTS " & database)

        ' The first drop returns True, and once the database is gone a second drop returns False.
        Assert.True(New QcDatabase().DropMySQLDatabase(database, ServerConnectionString()))

        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM information_schema.schemata WHERE schema_name = @value", value:=database)))
        Assert.False(New QcDatabase().DropMySQLDatabase(database, ServerConnectionString()))
    End Sub

End Class
