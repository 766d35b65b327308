' Hands a list of vendor credits to the populate routine for the database type in
' gDatabaseSchema.DbType, so that schema must be set before this runs.
#Region "Imports"

Imports System.Collections.Generic
Imports Enumerations
Imports SDKDatabase
Imports System.Security.Cryptography
Imports System.Xml.Serialization

#End Region

Partial Public Class VendorCredits

    Private Sub SendResponseToDatabase(_vendorCreditList As List(Of VendorCredit))
        Try
            ' A type with no matching Case writes nothing and raises no error.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_vendorCreditList)
                Case DatabaseType.SqlServer
                    SQLServerPopulate(_vendorCreditList)
                ' SQL Server and Azure load through the same routine.
                Case DatabaseType.Azure
                    SQLServerPopulate(_vendorCreditList)
                Case DatabaseType.MySql
                    MySQLServerPopulate(_vendorCreditList)
                Case DatabaseType.Oracle
                    OraclePopulate(_vendorCreditList)
            End Select

        Catch ex As Exception
            ' The failure is logged and added to the error list.
            glog.LogEntry(gError, "Error Sending VendorCredit Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
