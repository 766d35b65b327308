Partial Public Class ItemReceipts
#Region "Constructor - Destructor"

#End Region

#Region "Public Methods"

#End Region
    '****************************************************************************************************
    'DELIVERY EVENT
    '****************************************************************************************************
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    '****************************************************************************************************
    'STATUS EVENT
    '****************************************************************************************************
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    '****************************************************************************************************
    'CANCEL EVENT
    '****************************************************************************************************
    Public Delegate Sub CancelEventEventHandler()
    '****************************************************************************************************
    'ERROR EVENT
    '****************************************************************************************************
    Public Delegate Sub ErrorEventEventHandler(ByVal _Message As String)
End Class
