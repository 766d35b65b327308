' Routes a list of credit card credits to the populate routine that matches the configured
' database type, and logs and records any failure instead of letting it propagate.
Imports SDKDatabase

Partial Public Class CreditCardCredits

#Region "Member Variables"
#End Region

#Region "Member Functions"

#Region "Send Response to Database"

    Private Sub SendResponseToDatabase(ByVal _creditCardCreditList As List(Of CreditCardCredit))

        Try
            ' The target comes from the shared schema setting. A type not listed here matches no
            ' case, so nothing is written and no error is raised.
            Select Case Module_SDKCore.gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.ACCESS
                    AccessPopulate(_creditCardCreditList)

                ' SQL Server and Azure share one populate routine.
                Case Enumerations.DatabaseType.SQLServer,
                     Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_creditCardCreditList)

                Case Enumerations.DatabaseType.MYSQL
                    MySQLServerPopulate(_creditCardCreditList)

                Case Enumerations.DatabaseType.ORACLE
                    OraclePopulate(_creditCardCreditList)

            End Select

        Catch ex As Exception
            ' Any exception from a populate routine is logged here and added to the error list.
            ' It is not rethrown.
            glog.LogEntry(gError, "Error Sending CreditCardCredit Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try

    End Sub

#End Region

#End Region


End Class
