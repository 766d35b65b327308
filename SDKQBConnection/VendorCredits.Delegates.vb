' Declares the callback signatures that the VendorCredits partial class uses to report status
' text, record progress and cancellation.
Imports System.Data.SqlClient
Imports QBFC16Lib

Partial Public Class VendorCredits
    Inherits QuickBooks


    '#####################################################################################################################################
    '##### QUICKBOOKS CLASS HANDLING FOR QWC
    '#####################################################################################################################################
    Public Delegate Sub StatusEventEventHandler(_Status As String)
    ''' <summary>
    ''' Progress callback that receives the number of records sent so far and the overall record
    ''' total.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Carries no arguments, so a handler gets only the signal and no cancellation details.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
End Class
