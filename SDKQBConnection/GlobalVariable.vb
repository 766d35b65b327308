''' <summary>
''' State of the current sync run that the handler classes share, read bare or as
''' GlobalVariable.x. The caller sets gCurrentTableNameDB, gRefreshDatabase and
''' gPullPreviousRequests; the handlers count rows and records and keep each request and response.
''' </summary>
Public Module GlobalVariable

    Public gCurrentTableNameDB As String = ""
    ''' <summary>
    ''' After a record is sent to QuickBooks, its database rows are refreshed from the reply.
    ''' </summary>
    Public gRefreshDatabase As Boolean = False
    Public gPullPreviousRequests As Boolean = False
    Public gLatestDatetime As Date
    Public glogDB As New Enumerations.LSLogFile()

    ' Database rows written
    Public gRowsAdded As Integer = 0
    Public gRowsUpdated As Integer = 0
    Public gRowsDeleted As Integer = 0

    ' Records sent to QuickBooks, and the totals to send, for RecordEvent
    Public gRecordAdded As Integer = 0
    Public gRecordUpdated As Integer = 0
    Public gRecordDeleted As Integer = 0
    Public gRecordAddCount As Integer = 0
    Public gRecordUpdateCount As Integer = 0
    Public gRecordDeleteCount As Integer = 0

    ''' <summary>
    ''' (ID, request) and (ID, response) of each record sent.
    ''' </summary>
    Public gRequestXmlList As New List(Of Tuple(Of String, String))
    Public gResponseXmlList As New List(Of Tuple(Of String, String))

End Module
