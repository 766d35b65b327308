Namespace Global.Enumerations

    ''' <summary>
    ''' Database engine. The numbers are stored in the config (CInt(DbType)) and tested as numbers
    ''' (JobTypes.vb, Account.vb): 0 Access, 1 MySQL, 2 SQL Server, 3 Oracle, 4 Azure.
    ''' </summary>
    Public Enum DatabaseType
        Access = 0
        MySQL = 1
        SQLServer = 2
        Oracle = 3
        Azure = 4
    End Enum

End Namespace
