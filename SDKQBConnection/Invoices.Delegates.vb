' Delegate signatures for the partial Invoices class: a parameterless cancel handler, and handlers
' taking a message, two counts, or a status string.
Option Strict Off

Imports System.Data.OleDb
Imports Enumerations

Imports System
Imports SDKQBConnection.Database

Partial Public Class Invoices


#Region "EventHandler"

    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(ByVal _Message As String)
    ''' <summary>
    ''' _CountTotal lacks an explicit ByVal but is still passed by value, since ByVal is the Visual
    ''' Basic default.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

#End Region
End Class
