''' <summary>
''' Holds one deleted-transaction record as string fields, all set to empty strings on construction.
''' PrintData joins them into a single line of text with a label before each value.
''' </summary>
Public Class TxnDeletedRet
    Public TxnDelType As String
    Public TxnID As String                                    'UUID
    Public TimeCreated As String                              'DATETIMETYPE
    Public TimeDeleted As String                              'DATETIMETYPE
    Public RefNumber As String                                'STRTYPE

    Public Sub New()
        TxnDelType = ""
        TxnID = ""
        TimeCreated = ""
        TimeDeleted = ""
        RefNumber = ""
    End Sub

    Public Function PrintData()
        PrintData = "TxnDelType: " & TxnDelType & ". TxnID: " & TxnID & ". TimeCreated: " & TimeCreated & ". TimeDeleted: " & TimeDeleted & ". RefNumber: " & RefNumber
    End Function

End Class
