' Declares delegate signatures for parameterless cancel notifications, two-integer record progress
' reports and string status messages on CreditMemos.
Imports System
Imports SDKQBConnection.Enumerations
Imports QBFC13Lib
Imports QuickBooks
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types
Imports MySql.Data.MySqlClient

Partial Public Class CreditMemos

#Region "Public Events"

    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' Handlers receive two counts, apparently records sent and total records.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(_Status As String)

#End Region

End Class
