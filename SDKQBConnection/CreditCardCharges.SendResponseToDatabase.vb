Option Explicit On
Option Strict On
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports QBFC13Lib
Imports SDKDatabase


Partial Public Class CreditCardCharges
#Region "Variables"

#End Region

#Region "Public methods"
#Region "SendDataToDatabase"
    ''' <summary>
    ''' Writes the charges parsed from a QuickBooks response into the configured database, choosing
    ''' the populate routine by gDatabaseSchema.DbType; AddRecords and ModRecords call it with the
    ''' list rebuilt from the returned record.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _creditCardChargeList As List(Of CreditCardCharge))
        ' No exception escapes, so AddRecords and ModRecords go on to mark the operation field
        ' even when this write failed.
        Try

            ' A database type with no matching case writes nothing and logs nothing.
            Select Case gDatabaseSchema.DbType
                ' Access, MySQL and Oracle each have their own writer.
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_creditCardChargeList)
                ' SQL Server and Azure share one writer.
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_creditCardChargeList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_creditCardChargeList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_creditCardChargeList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_creditCardChargeList)
            End Select
        Catch ex As Exception
            ' The failure is logged and added to the error list.
            glog.LogEntry(gError, "Error Sending CreditCardCharge Response to database. " & ex.Message, gMyName, False)
            ' The key argument is empty here, unlike per-record calls that pass gIDKEYUpdating,
            ' because the failure covers the whole list.
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

#End Region

#Region "Private methods"

#End Region


End Class
